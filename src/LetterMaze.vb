''' <summary>
''' Runs a letter-path puzzle on a square grid. NewGame picks a target letter and a grid size.
''' CreateNewTable fills every cell with other random letters, and CreateMaze overwrites a random
''' left-to-right walk with the target letter, numbering those cells in path order through m_ID. The
''' player must click the path cells in that order: MouseClick compares each hit with m_CorrectIndex
''' and, when m_LastIndex is reached, animates the chest and starts NewGameTimer. When help speech
''' is on, m_ShowTimer plays the help and then the letter, and no clicks are accepted until it
''' finishes.
''' </summary>
Public Class LetterMaze

    ''' <summary>
    ''' Parallel to m_TableRects and stored row by row, so index = row * m_NumLetters + column;
    ''' filler sprites carry m_ID -1 and path sprites carry their step number.
    ''' </summary>
    Private m_TableLetters As New List(Of SpriteClass)
    Private m_TableRects As New List(Of RectangleF)
    Private m_BgColors As New List(Of Color)

    ''' <summary>
    ''' Refers to either m_DiamondA or m_DiamondB, chosen per round; it marks the path start and
    ''' becomes the image of each correctly clicked cell.
    ''' </summary>
    Private m_Diamond As SpriteClass
    Private m_DiamondA As New SpriteClass
    Private m_DiamondB As New SpriteClass

    Private m_BgColor As Color = Color.White

    Private m_EndMarker As New SpriteClass

    ''' <summary>
    ''' Grid area computed once in SetupForm; every cell rectangle is cut from it.
    ''' </summary>
    Private m_TableRect As Rectangle = Nothing

    Private m_DrawPen As New Pen(Color.DarkSlateBlue, 2)

    Private m_ShowTimer As New Timer

    Private m_LetterSnd As New MMedia

    Private m_CorrectLetter As String

    'keep track of which has been pressed
    Private m_CorrectIndex As Integer = 0

    ''' <summary>
    ''' Path length set by CreateMaze; the round is won when m_CorrectIndex reaches it.
    ''' </summary>
    Private m_LastIndex As Integer = 0

    ''' <summary>
    ''' Profile help-speech value saved on Load; it decides whether m_ShowTimer runs and is written
    ''' back to the profile in Disposed.
    ''' </summary>
    Private m_UseSpeech As Integer

    Private m_NumLetters As Integer = 4


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "lettermaze"

    End Sub


    Private Sub LetterMazeForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        AddHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick


        ' Read before the next line zeroes it, otherwise the saved value would always be 0 and
        ' could not be restored.
        m_UseSpeech = g_Profile.m_HelpSpeech(GetMixID())

        'Do not play the speec
        g_Profile.m_HelpSpeech(GetMixID()) = 0

        ' Loading and layout come before NewGame because it needs the table rectangle, the diamond
        ' sprites and the colour list.
        LoadGfx()

        LoadSfx()

        SetupForm()

        NewGame()

    End Sub

    Private Sub LoadGfx()


        m_Background.Load(AppPath() & "gfx\lettermaze\background.png", g_WPerc, g_HPerc, Me)

        For i As Integer = 0 To 3
            m_DiamondA.Load(AppPath() & "gfx\lettermaze\diamonda" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            m_DiamondB.Load(AppPath() & "gfx\lettermaze\diamondb" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next i

        m_EndMarker.Load(AppPath() & "gfx\lettermaze\chest0.png", g_WPerc, g_HPerc, Me)
        m_EndMarker.Load(AppPath() & "gfx\lettermaze\chest1.png", g_WPerc, g_HPerc, Me)

        'Build path for command letters
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()) <> 0)

        LoadMascotAnim("speecha")

        ' Candidate fill colours for clicked path cells; NewGame picks one per round.
        m_BgColors.Add(Color.FromArgb(205, 175, 230))
        m_BgColors.Add(Color.FromArgb(155, 215, 245))

        m_BgColors.Add(Color.FromArgb(170, 210, 195))
        m_BgColors.Add(Color.FromArgb(255, 225, 250))

        m_BgColors.Add(Color.FromArgb(160, 220, 220))

    End Sub


    Private Sub LoadSfx()

        m_LetterSnd.OpenMedia(AppPath() & "sfx\lettermaze\correctletter.wav")

    End Sub


    Private Sub LetterMazeForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed


        StopTimers()

        RemoveHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick


        ' Only the per-round letter sprites are in this list, so the diamond and chest sprites are
        ' cleaned separately.
        CleanUpSpriteList(m_TableLetters)

        m_DiamondA.CleanUp()
        m_DiamondB.CleanUp()

        m_EndMarker.CleanUp()

        m_DrawPen.Dispose()


        m_LetterSnd.CloseMedia()

        ' The help setting turned off in Load belongs to the profile; give it back.
        g_Profile.m_HelpSpeech(GetMixID()) = m_UseSpeech

    End Sub

    Private Sub StopTimers()

        NewGameTimer.Stop()
        m_ShowTimer.Stop()

    End Sub


    Private Sub SetupForm()

        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)
        ToogleCommonExtras(False, False)

        m_Background.SetRect(Me.ClientRectangle)

        ' A 1000 × 700 client gives a table at (150, 70) sized 700 × 560.
        m_TableRect.Width = Me.ClientRectangle.Width * 0.7
        m_TableRect.Height = Me.ClientRectangle.Height * 0.8

        m_TableRect.X = Me.ClientRectangle.Width * 0.15
        m_TableRect.Y = Me.ClientRectangle.Height * 0.1

    End Sub


    Public Overrides Sub NewGame()

        StopTimers()

        m_CorrectLetter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))

        ' Next(8, 11) excludes 11, giving 8 to 10; levels 0, 1 and 2 replace this with 6, 7 and 8,
        ' and any other level keeps the random size.
        m_NumLetters = m_Rnd.Next(8, 11)

        If g_Profile.m_Level(GetMixID()) = 0 Then
            m_NumLetters = 6
        End If
        If g_Profile.m_Level(GetMixID()) = 1 Then
            m_NumLetters = 7
        End If
        If g_Profile.m_Level(GetMixID()) = 2 Then
            m_NumLetters = 8
        End If

        ' CreateMaze reads the cell rectangles and the m_Diamond chosen here, so this call must
        ' come first.
        CreateNewTable()

        CreateMaze()

        m_BgColor = m_BgColors(m_Rnd.Next(0, m_BgColors.Count))

        ' Tag 0 makes the first tick play the help speech.
        If m_UseSpeech Then

            m_ShowTimer.Tag = 0
            m_ShowTimer.Interval = 500
            m_ShowTimer.Start()

        End If

        Me.Refresh()

    End Sub


    Private Sub CreateNewTable()

        Dim curX As Integer
        Dim curY As Integer

        Dim colNum As Integer

        Dim colSize As Integer
        Dim rowSize As Integer

        Dim tmpSprite As SpriteClass
        Dim letter As String

        Dim tmpRect As RectangleF

        Dim pNum As Integer


        'StartPosition
        curX = m_TableRect.X
        curY = m_TableRect.Y
        
        ' The division is floating point and the Integer target rounds it: a 700-pixel table with
        ' 6 letters gives 116.67, stored as 117.
        colSize = m_TableRect.Width / m_NumLetters
        rowSize = m_TableRect.Height / m_NumLetters


        m_TableRects.Clear()
        CleanUpSpriteList(m_TableLetters)
        colNum = 0
        For pNum = 0 To (m_NumLetters * m_NumLetters) - 1

            letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))
            ' Keeps the target letter out of filler cells, so it appears only on the path.
            While letter = m_CorrectLetter
                letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))
            End While
            tmpSprite = CommonLangList.LoadLetterImage(Me, letter, True, False)
            tmpRect = New RectangleF(curX, curY, colSize, rowSize)
            tmpSprite.PlaceInRect(tmpRect, 0, True)

            'default
            tmpSprite.m_ID = -1

            m_TableLetters.Add(tmpSprite)

            m_TableRects.Add(tmpRect)

            colNum += 1
            curX += colSize
            ' After a full row the position returns to the left edge one row lower.
            If colNum = m_NumLetters Then
                curX = m_TableRect.X
                curY += rowSize
                colNum = 0
            End If

        Next pNum


        ' Next(0, 2) returns 0 or 1; a nonzero result picks diamond A.
        If m_Rnd.Next(0, 2) Then
            m_Diamond = m_DiamondA
        Else
            m_Diamond = m_DiamondB
        End If

        m_Diamond.SetHeight(rowSize, True)
        m_Diamond.SetImageHeight(40)
        m_EndMarker.SetFrame(0, True)
        m_EndMarker.m_RestartAnim = False

    End Sub

    Private Sub CreateMaze()

        Dim curPos As Integer
        Dim colNum As Integer
        Dim nextPos As Integer
        Dim eX As Integer
        Dim eY As Integer
        Dim rndMove As Integer
        Dim okMove As Boolean

        m_CorrectIndex = 0

        ' Starts in column 0 of a random row; with 6 letters and row 2 this is index 12, and the
        ' second insertion at 13 reaches column 1, which colNum = 1 records.
        curPos = m_Rnd.Next(0, m_NumLetters) * m_NumLetters
        colNum = 1

        eX = m_TableRect.X - (m_Diamond.m_Rect.Width * 0.75)
        eY = m_TableLetters(curPos).m_Rect.Y + m_TableLetters(curPos).m_Rect.Height * 0.5 - m_Diamond.m_Rect.Height * 0.5
        m_Diamond.SetPos(eX, eY)

        InsertLetter(curPos)
        curPos += 1

        InsertLetter(curPos)

        While colNum < m_NumLetters - 1
            'rest of the collums
            nextPos = curPos
            rndMove = 0

            While True

                ' 0 moves right, 1 moves up a row (-N), 2 moves down a row (+N); with no left move
                ' the walk never goes back a column.
                rndMove = m_Rnd.Next(0, 3)

                If rndMove = 0 Then nextPos = curPos + 1
                If rndMove = 1 Then nextPos = curPos - m_NumLetters
                If rndMove = 2 Then nextPos = curPos + m_NumLetters

                okMove = True
                ' A move is rejected when it leaves the board, hits a path cell, or, for up and
                ' down, lands right of a path cell; the loop then retries.
                If nextPos >= 0 And nextPos < m_TableLetters.Count Then

                    If m_TableLetters(nextPos).m_Text = m_CorrectLetter Then okMove = False

                    'Not same letter in both direction ahead
                    If rndMove > 0 And nextPos - 1 > 0 Then
                        If m_TableLetters(nextPos - 1).m_Text = m_CorrectLetter Then okMove = False
                    End If

                Else
                    okMove = False
                End If

                If okMove Then Exit While

            End While

            curPos = nextPos
            InsertLetter(curPos)

            'only a move to the right counts as a new column
            If rndMove = 0 Then
                colNum += 1
            End If

        End While


        ' The chest sits 10 scaled pixels right of the final cell, centred on its row.
        eX = m_TableRects(curPos).Right + 10 * g_WPerc
        eY = m_TableLetters(curPos).m_Rect.Y + m_TableLetters(curPos).m_Rect.Height * 0.5 - m_EndMarker.m_Rect.Height * 0.5
        m_EndMarker.SetPos(eX, eY)

        ' The insertion counter now equals the path length; resetting it makes step 0 the first
        ' expected click.
        m_LastIndex = m_CorrectIndex
        m_CorrectIndex = 0

    End Sub


    ''' <summary>
    ''' Swaps the filler sprite for a target-letter sprite numbered with m_CorrectIndex and advances
    ''' the counter; the old sprite is cleaned because the list slot is overwritten.
    ''' </summary>
    Private Sub InsertLetter(ByVal aPos As Integer)


        m_TableLetters(aPos).CleanUp()
        m_TableLetters(aPos) = CommonLangList.LoadLetterImage(Me, m_CorrectLetter, True, False)
        m_TableLetters(aPos).m_bActive = False
        m_TableLetters(aPos).m_ID = m_CorrectIndex
        m_TableLetters(aPos).PlaceInRect(m_TableRects(aPos), 0, True)

        m_CorrectIndex += 1

    End Sub


    Private Sub LetterMazeForm_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        Dim pR As RectangleF
        Dim pNum As Integer


        If NewGameTimer.Enabled Or m_ShowTimer.Enabled Then Exit Sub

        For pNum = 0 To m_TableRects.Count - 1
            pR = m_TableRects(pNum)
            If pR.Contains(e.X, e.Y) Then

                ' Filler cells carry -1 and already clicked cells a lower step, so only the next
                ' path step matches.
                If m_TableLetters(pNum).m_ID = m_CorrectIndex Then

                    m_LetterSnd.PlayMedia(False, False)

                    m_TableLetters(pNum).m_bActive = True
                    m_TableLetters(pNum).SetExternalImages(m_Diamond, True)
                    m_TableLetters(pNum).PlaceInRect(m_TableRects(pNum), 0, True)
                    m_TableLetters(pNum).SetImageHeight(40)

                    m_TableLetters(pNum).StartAnim(300, Me)

                    Me.Refresh()

                    m_CorrectIndex += 1


                    ' Reaching m_LastIndex means every path cell is clicked; the running
                    ' NewGameTimer then also blocks further clicks.
                    If m_CorrectIndex = m_LastIndex Then

                        m_EndMarker.StartAnim(1000, Me)

                        m_CorrectSnd.PlayMedia(False, False)
                        NewGameTimer.Tag = 1      'newgame
                        NewGameTimer.Interval = 2500
                        NewGameTimer.Start()
                    End If


                Else

                    'wrong
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Exit For
            End If
        Next pNum

    End Sub


    Private Sub LetterMazeForm_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        For Each rect As RectangleF In m_TableRects
            If rect.Contains(e.X, e.Y) Then
                Cursor = Cursors.Hand
            End If
        Next

    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

        If m_ShowTimer.Tag = 0 Then
            m_ShowTimer.Interval = m_HelpSpeech.Length + 500
            m_ShowTimer.Tag = 1
            m_HelpSpeech.PlayMedia(False, False)
        Else

            m_ShowTimer.Stop()
            m_ShowTimer.Tag = 0

            ' Every path sprite shows m_CorrectLetter, so the first one in list order is enough to
            ' say it.
            For Each sprite As SpriteClass In m_TableLetters
                If sprite.m_ID >= 0 Then
                    sprite.PlaySpeech()
                    Exit For
                End If
            Next

        End If

    End Sub

    Private Sub LetterMazeForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Dim pNum As Integer

        m_Background.Draw(e.Graphics, False)


        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        For pNum = 0 To m_TableLetters.Count - 1

            ' Cells are filled white, clicked path cells are overpainted with the round colour,
            ' then letter and border are drawn.
            e.Graphics.FillRectangle(Brushes.White, Rectangle.Round(m_TableRects(pNum)))
            If m_TableLetters(pNum).m_bActive Then
                Using pBrush As New SolidBrush(m_BgColor)
                    e.Graphics.FillRectangle(pBrush, Rectangle.Round(m_TableRects(pNum)))
                End Using
            End If

            m_TableLetters(pNum).Draw(e.Graphics, True)


            e.Graphics.DrawRectangle(m_DrawPen, Rectangle.Round(m_TableRects(pNum)))

        Next

        ' Drawn after the grid so they stay on top.
        m_Diamond.Draw(e.Graphics, False)
        m_EndMarker.Draw(e.Graphics, False)

    End Sub

End Class
