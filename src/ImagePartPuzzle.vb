' Builds a picture puzzle from the next word's image: the image is drawn into a bitmap sized to
' fit left of the mascot, cut into a grid of parts, and the parts are shuffled. The player clicks
' two movable parts to swap their on-screen rectangles. After each swap, CheckPositions compares
' every part with the rectangle recorded before shuffling and locks parts that are home. When
' IsGameOver holds, ShowTimer hides the borders to reveal the whole picture and starts
' NewGameTimer. SetupForm must run before NewGame, because CreateImagePuzzle sizes everything from
' m_ImagePosRect and the offsets.
Imports System.Drawing.Drawing2D

Public Class ImagePartPuzzle
    Inherits GameBaseForm
    Private m_Image As New SpriteClass
    Private m_PuzzleParts As New List(Of SpriteClass)
    ''' <summary>
    ''' Home rectangle of each part, in the same index order as m_PuzzleParts, captured after
    ''' centring and before shuffling.
    ''' </summary>
    Private m_CorrectRects As New List(Of RectangleF)
    ''' <summary>
    ''' Only Width and Height are set; X and Y stay zero, and the on-screen position comes from
    ''' m_OffX and m_OffY, which are added when parts are centred and when the finish frame is
    ''' drawn.
    ''' </summary>
    Private m_ImagePosRect As Rectangle
    Private m_NumCols As Integer = 4
    Private m_NumRows As Integer = 4
    Private m_BorderSize As Integer = 5

    ''' <summary>
    ''' Part IDs of the first and second pick; -1 means nothing is picked. Swap and Paint use these
    ''' IDs directly as list indexes.
    ''' </summary>
    Private m_SelA As Integer = -1
    Private m_SelB As Integer = -1

    Private m_OffX As Single = 0.0F
    Private m_OffY As Single = 0.0F

    Private m_ShowTimer As New Timer

    Private m_Music As New MMedia
    Private m_MoveSnd As New MMedia
    Private m_ShowSnd As New MMedia

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "puzzle"
        m_GameName = "imagepuzzle"
    End Sub

    Private Sub WordPuzzle_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler m_ShowTimer.Tick, AddressOf Me.ShowTimer_Tick

        LoadLevelWordList(True)
        CommonLangList.SetLetterPath(g_Profile.m_Capital(Me.GetMixID))
        LoadGfx()
        LoadSfx()

        Me.SetupForm()
        Me.NewGame()
    End Sub

    Private Sub LoadGfx()
        LoadMascotAnim("speecha")
        Me.BackColor = Color.FromArgb(45, 54, 166)
    End Sub

    Private Sub LoadSfx()
        m_Music.OpenMedia(AppPath() & "music\imagepuzzle\music.wav")

        m_MoveSnd.OpenMedia(AppPath() & "sfx\imagepuzzle\move.wav")
        m_ShowSnd.OpenMedia(AppPath() & "sfx\imagepuzzle\show.wav")
    End Sub

    Private Sub WordPuzzle_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_ShowTimer.Stop()
        RemoveHandler m_ShowTimer.Tick, AddressOf Me.ShowTimer_Tick

        m_Image.CleanUp()

        CleanUpSpriteList(m_PuzzleParts)

        m_Music.CloseMedia()

        m_MoveSnd.CloseMedia()
        m_ShowSnd.CloseMedia()
    End Sub

    Private Sub SetupForm()
        Me.SetupCommonInterface(Me, True)

        Me.ToogleCommonButtons(g_Profile.m_GameStopBtn(Me.GetMixID), g_Profile.m_NextBtn(Me.GetMixID), False, True)
        Me.ToogleCommonExtras(False, g_Profile.m_Mascot(Me.GetMixID))

        ' Starts at 90% of the client height and shrinks by 2% per pass until the image's right
        ' edge clears the mascot. With a 1024x768 client, the first pass gives height 691, width
        ' 691*1024/768 = 921 after Integer rounding, and m_OffX = (1024-921)*0.5 = 51.5. The body
        ' always runs at least once.
        Dim fMul As Single = 0.9F

        Do
            m_ImagePosRect.Height = Me.ClientRectangle.Height * fMul
            ' Keeps a 4:3 aspect ratio.
            m_ImagePosRect.Width = m_ImagePosRect.Height * 1024 / 768

            m_OffX = (Me.ClientRectangle.Width - m_ImagePosRect.Width) * 0.5
            m_OffY = (Me.ClientRectangle.Height - m_ImagePosRect.Height) * 0.5

            fMul -= 0.02
        Loop While m_OffX + m_ImagePosRect.Width >= m_Mascot.m_Rect.X
    End Sub

    Public Overrides Sub NewGame()
        m_ShowTimer.Stop()
        m_SelA = -1
        m_SelB = -1

        ' Levels 0 to 2 give fixed 2x2, 3x3 and 4x4 grids. Any higher level picks columns and rows
        ' independently from 2 to 4, so a 2x4 grid is possible; Next(0, 3) returns 0, 1 or 2.
        Select Case g_Profile.m_Level(Me.GetMixID)
            Case 0
                m_NumCols = 2
                m_NumRows = 2

            Case 1
                m_NumCols = 3
                m_NumRows = 3

            Case 2
                m_NumCols = 4
                m_NumRows = 4

            Case Else
                Dim numColsArray() As Integer = {2, 3, 4}
                Dim numRowsArray() As Integer = {2, 3, 4}

                m_NumCols = numColsArray(m_Rnd.Next(0, 3))
                m_NumRows = numRowsArray(m_Rnd.Next(0, 3))
        End Select

        Me.CreateImagePuzzle()

        m_Music.PlayMedia(False, False)

        Me.Refresh()
    End Sub

    Private Sub CreateImagePuzzle()
        Dim puzzleImage As New Bitmap(m_ImagePosRect.Width, m_ImagePosRect.Height)
        Dim puzzleGfx As Graphics = Graphics.FromImage(puzzleImage)

        m_Image.CleanUp()

        CommonLangList.LoadWordImage(m_WordList.NextWord(), Me, m_Image)
        ' The image is scaled to the puzzle height and drawn at its own position into the
        ' off-screen bitmap, which the parts are cut from.
        m_Image.SetHeight(m_ImagePosRect.Height, True)
        m_Image.Draw(puzzleGfx, False)

        Me.AddPuzzleParts(puzzleImage)
        Me.CenterPuzzle()
        Me.AddCorrectPos()

        ' The home rectangles have already been recorded, so any rectangle a part holds after this
        ' can be compared against them.
        ShuffleSpriteListPos(m_PuzzleParts)

        ' Parts that the shuffle left in place are locked at once. No sound plays, because both
        ' selections are -1 here.
        Me.CheckPositions(False)

        puzzleImage.Dispose()
        puzzleGfx.Dispose()
    End Sub

    Private Sub AddPuzzleParts(ByRef aPuzzleImage As Bitmap)
        CleanUpSpriteList(m_PuzzleParts)

        ' The Double quotient is rounded to an Integer, so pixels beyond cols*colW are not used;
        ' for example, 921/4 gives colW 230.
        Dim colW As Integer = m_ImagePosRect.Width / m_NumCols
        Dim rowH As Integer = m_ImagePosRect.Height / m_NumRows
        Dim index As Integer = 0

        For y As Integer = 0 To m_NumRows - 1
            For x As Integer = 0 To m_NumCols - 1
                ' Parts are numbered row by row, so m_ID = y*m_NumCols + x, and src is also the
                ' part's unshifted home rectangle.
                Dim src As New Rectangle(x * colW, y * rowH, colW, rowH)
                Dim rect As New Rectangle(0, 0, colW, rowH)
                Dim partBmp As New Bitmap(colW, rowH)
                Dim partGfx As Graphics = Graphics.FromImage(partBmp)

                partGfx.DrawImage(aPuzzleImage, rect, src, GraphicsUnit.Pixel)

                Dim part As New SpriteClass

                ' partBmp is handed to the sprite and is not disposed here, unlike partGfx.
                part.AddBitmap(partBmp, Me)
                part.SetRect(src)
                part.SetBorder(Color.White, -1)
                part.m_BorderPen.Width = m_BorderSize
                part.m_ID = index
                part.m_bActive = True
                m_PuzzleParts.Add(part)

                index += 1


                partGfx.Dispose()
            Next
        Next
    End Sub

    Private Sub CenterPuzzle()
        For Each p As SpriteClass In m_PuzzleParts
            p.m_Rect.X += m_OffX
            p.m_Rect.Y += m_OffY
        Next
    End Sub

    Private Sub AddCorrectPos()
        m_CorrectRects.Clear()

        For Each p As SpriteClass In m_PuzzleParts
            m_CorrectRects.Add(p.m_Rect)
        Next
    End Sub

    ''' <summary>
    ''' Only the rectangles are exchanged; the list order and IDs stay put. Both borders are reset
    ''' to plain white, which clears the light-blue selection highlight.
    ''' </summary>
    Private Sub Swap()
        Dim a As New RectangleF

        a = m_PuzzleParts(m_SelA).m_Rect
        m_PuzzleParts(m_SelA).m_Rect = m_PuzzleParts(m_SelB).m_Rect
        m_PuzzleParts(m_SelB).m_Rect = a

        m_PuzzleParts(m_SelA).SetBorder(Color.White, m_BorderSize)
        m_PuzzleParts(m_SelB).SetBorder(Color.White, m_BorderSize)
    End Sub

    Private Sub CheckPositions(ByVal aPlaySound As Boolean)
        For i As Integer = 0 To m_PuzzleParts.Count - 1
            ' Exact rectangle equality decides whether a part is home. A part that is home becomes
            ' inactive, so later clicks on it only play the wrong sound.
            If m_PuzzleParts(i).m_Rect = m_CorrectRects(i) Then
                m_PuzzleParts(i).m_bActive = False

                ' The correct sound plays only when one of the two parts just swapped has landed
                ' home.
                If i = m_SelA Or i = m_SelB Then
                    m_CorrectSnd.PlayMedia(False, False)
                End If
            Else
                m_PuzzleParts(i).m_bActive = True
            End If
        Next

        ' The move sound is skipped while the correct sound is still playing, so at most one of
        ' the two is started.
        If aPlaySound Then
            If Not m_CorrectSnd.IsPlaying Then
                m_MoveSnd.PlayMedia(False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wins when every list index matches its part ID and no part is still active; by
    ''' CheckPositions, that means every part sits on its home rectangle.
    ''' </summary>
    Private Function IsGameOver() As Boolean
        For i As Integer = 0 To m_PuzzleParts.Count - 1
            If i <> m_PuzzleParts(i).m_ID Then
                Return False
            End If
        Next

        For Each p As SpriteClass In m_PuzzleParts
            If p.m_bActive Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Used around printing: hiding sets a white background and parks the old background colour in
    ''' ForeColor, and showing restores it from there. The main frame and save button stay hidden
    ''' either way.
    ''' </summary>
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        Me.ToogleCommonInterface(isVisible)

        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False

        If isVisible Then
            Me.BackColor = Me.ForeColor
        Else
            Me.ForeColor = Me.BackColor
            Me.BackColor = Color.White
        End If

        Me.Refresh()
    End Sub

    Private Sub WordPuzzle_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' A print click hides the interface, prints the form and restores it, then returns without
        ' touching the puzzle.
        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            Me.ToogleInterface(False)

            Me.PrintForm()

            Me.ToogleInterface(True)

            Exit Sub
        End If

        For i As Integer = 0 To m_PuzzleParts.Count - 1
            If m_PuzzleParts(i).IsUnder(e.X, e.Y, False) Then
                If Not m_PuzzleParts(i).m_bActive Then
                    m_WrongSnd.PlayMedia(False, False)
                Else
                    ' Clicking the already-picked part cancels the pick. A first click picks a
                    ' part and highlights it; a second click on another active part swaps the two,
                    ' then both picks are cleared.
                    If m_SelA = m_PuzzleParts(i).m_ID Then
                        m_SelA = -1
                        m_PuzzleParts(i).SetBorder(Color.White, 2)
                    ElseIf m_SelA = -1 Then
                        m_SelA = m_PuzzleParts(i).m_ID
                        m_PuzzleParts(i).SetBorder(Color.LightBlue, 4)
                    Else
                        m_SelB = m_PuzzleParts(i).m_ID

                        Swap()
                        Me.CheckPositions(True)

                        m_SelA = -1
                        m_SelB = -1

                        If Me.IsGameOver() Then
                            ' The finish reveal is deferred to ShowTimer.
                            m_ShowTimer.Start()
                            Exit For
                        End If
                    End If
                End If

                Exit For
            End If
        Next

        Me.Refresh()
    End Sub

    Private Sub WordPuzzle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each p As SpriteClass In m_PuzzleParts
            ' The cursor becomes a hand over any part that can still be moved.
            If p.IsUnder(e.X, e.Y, False) AndAlso p.m_bActive Then
                Me.Cursor = Cursors.Hand
            End If
        Next
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' One-shot handler: it removes the borders so the solved parts read as one picture, then
        ' starts the next round through NewGameTimer.
        m_ShowTimer.Stop()

        For Each p As SpriteClass In m_PuzzleParts
            p.m_bUseBorder = False
        Next

        m_ShowSnd.PlayMedia(False, False)
        m_Music.StopMedia()

        NewGameTimer.Tag = 1
        NewGameTimer.Start()

        Me.Refresh()
    End Sub

    Private Sub WordPuzzle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)

        For Each p As SpriteClass In m_PuzzleParts
            p.Draw(e.Graphics, False)
        Next

        ' While the next game is pending, a white frame is drawn around the whole solved image at
        ' its on-screen offset.
        If NewGameTimer.Enabled Then
            Dim Rect As Rectangle = m_ImagePosRect

            Rect.X += m_OffX
            Rect.Y += m_OffY

            Dim framePen As New Pen(Color.White, 4)
            e.Graphics.DrawRectangle(framePen, Rect)
            framePen.Dispose()
        End If

        ' The selected part is drawn a second time so its highlight sits above its neighbours'
        ' borders.
        If m_SelA >= 0 Then
            m_PuzzleParts(m_SelA).Draw(e.Graphics, False)
        End If
    End Sub
End Class
