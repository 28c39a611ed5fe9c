''' <summary>
''' Runs a counting round in which a random number of copies of one word's picture is laid out on a
''' three-by-three grid, and the player clicks the interface number that matches how many there are.
''' Load prepares the word list, graphics and grid, then NewGame takes the next word and a count
''' whose range depends on the level. CreateImages places that many sprites using a layout from
''' CreatePositions. A correct click starts AnimTimer, whose Tag steps through revealing the large
''' number, speaking the count, and playing the word's sound effect and speech, then shows the
''' mascot and starts NewGameTimer. The count is never stored on its own: m_Images.Count is the
''' answer throughout.
''' </summary>
Public Class HowMany
    Inherits GameBaseForm

    ''' <summary>
    ''' The current round's word, which supplies the picture file, speech file, plural form and
    ''' sound effect used by every later step of the round.
    ''' </summary>
    Private m_WordData As WordDataClass
    Private m_BigNumber As New SpriteClass
    Private m_Images As New List(Of SpriteClass)
    ''' <summary>
    ''' Nine grid cells in row-major order (0–2 top row, 3–5 middle, 6–8 bottom), filled once by
    ''' SetupForm; CreatePositions reads cells by index up to 8, so the list must hold exactly these
    ''' nine entries.
    ''' </summary>
    Private m_ImagePos As New List(Of Rectangle)
    ''' <summary>
    ''' Box to the right of the grid where the large number/question sprite is drawn.
    ''' </summary>
    Private m_BigNumPos As New Rectangle

    Private m_BgColor As Color = Color.LightBlue
    Private m_NumPerRow As Integer = 3
    Private m_FrameTime As Integer = 150

    ''' <summary>
    ''' Each clip player is closed and reopened with a new file each time it is used, and is closed
    ''' again when the form is disposed.
    ''' </summary>
    Private m_NumberSpeech As New MMedia
    Private m_WordSpeech As New MMedia
    Private m_WordSfx As New MMedia

    Public Sub New()

        m_GameBaseName = "numbers"
        m_GameName = "howmany"
    End Sub
    Private Sub HowMany_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The order matters: the word list must exist before NewGame reads NextWord, and SetupForm
        ' must fill m_ImagePos before NewGame reaches CreateImages, which looks up grid cells.
        LoadLevelWordList(True)
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID))
        LoadGfx()
        LoadSfx()

        SetupForm()

        NewGame()

    End Sub
    Private Sub LoadGfx()

        m_Background.Load(AppPath() & "gfx\howmany\background.png", g_WPerc, g_HPerc, Me)
        LoadInterfaceNumbers()
        LoadMascotAnim("speecha")

    End Sub
    Private Sub LoadSfx()



    End Sub
    Private Sub HowMany_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' The timer is stopped first so that a pending tick cannot play or reopen media that the
        ' following lines close.
        AnimTimer.Stop()
        m_BigNumber.CleanUp()

        CleanUpSpriteList(m_Images)
        CleanUpSpriteList(m_InterfaceNumbers)

        m_NumberSpeech.CloseMedia()
        m_WordSpeech.CloseMedia()
        m_WordSfx.CloseMedia()

    End Sub
    Private Sub SetupForm()

        SetupCommonInterface(Me)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID))
        ToogleCommonExtras(g_Profile.m_Star(GetMixID), True)

        m_Background.SetRect(Me.ClientRectangle)

        ' Each cell is a third of 60% of the client width and 65% of the client height; for a
        ' 1000x600 client, cells are 200x130, the columns start at x 100, 300 and 500, and the
        ' rows at y 48, 178 and 308.
        Dim aHeight As Single = Me.ClientRectangle.Height * 0.65 / m_NumPerRow
        Dim aWidth As Single = Me.ClientRectangle.Width * 0.6 / m_NumPerRow
        Dim aStartX As Single = Me.ClientRectangle.Width * 0.1
        Dim aStartY As Single = Me.ClientRectangle.Height * 0.08

        ' Cells are added left to right, and after the 3rd and 6th cell the row moves down one
        ' cell height and x returns to the left margin.
        For i As Integer = 1 To 9
            Dim aRect As New Rectangle(aStartX, aStartY, aWidth, aHeight)
            m_ImagePos.Add(aRect)

            aStartX += aWidth

            If i = 3 Or i = 6 Then
                aStartY += aHeight
                aStartX = Me.ClientRectangle.Width * 0.1
            End If
        Next
        ' The box runs from the grid's right edge (cell 8) to the side strip of width
        ' m_ISideWidth; with the 1000x600 example it starts at x 700, y 66, is 150 high and is 300
        ' minus m_ISideWidth wide.
        m_BigNumPos.Width = Me.ClientRectangle.Width - m_ImagePos(8).Right - m_ISideWidth
        m_BigNumPos.Height = Me.ClientRectangle.Height * 0.25
        m_BigNumPos.X = m_ImagePos(8).Right
        m_BigNumPos.Y = Me.ClientRectangle.Height * 0.11

    End Sub
    Public Overrides Sub NewGame()

        ' Tag is AnimTimer's step number; resetting it to 0 makes the next correct answer start
        ' from the reveal step. The timer is not started here, only by a correct click.
        AnimTimer.Tag = 0
        AnimTimer.Interval = 1

        m_WordData = m_WordList.NextWord

        ' Random's upper bound is exclusive, so level 0 yields 1–4 images, level 1 yields 1–6, and
        ' level 2 and above yield 1–9, matching the nine grid cells.
        Select Case g_Profile.m_Level(GetMixID)
            Case 0
                CreateImages(m_Rnd.Next(1, 5))
            Case 1
                CreateImages(m_Rnd.Next(1, 7))
            Case 2
                CreateImages(m_Rnd.Next(1, 10))
            Case Else
                CreateImages(m_Rnd.Next(1, 10))
        End Select

        ' The mascot stays hidden during play and is shown again by the last animation step.
        m_Mascot.m_bVisible = False

        Me.Refresh()

    End Sub
    Public Sub CreateImages(ByVal aNumber As Integer)

        ' The previous round's sprites are released first so images do not pile up; afterwards
        ' m_Images.Count must equal aNumber because it is the answer.
        m_BigNumber.CleanUp()
        CleanUpSpriteList(m_Images)

        Dim aPosList As New List(Of Rectangle)

        ' aNumber must be 1–9, which NewGame ensures; CreatePositions has a layout only for those
        ' counts.
        aPosList = CreatePositions(aNumber)

        For i As Integer = 1 To aNumber
            Dim aImage As New SpriteClass
            aImage.Load(AppPath() & "gfx\images\" & m_WordData.imageStr, g_WPerc, g_HPerc, Me)
            ' IDs are 1-based, one per copy of the picture.
            aImage.m_ID = i

            aImage.m_Speech = m_WordData.speech
            aImage.m_Speech = g_SpeechPath & aImage.m_Speech
            aImage.PlaceInRect(aPosList(i - 1))

            m_Images.Add(aImage)
        Next

        ' The number image and the question image go into one sprite; SetFrame(1) starts on the
        ' question image, and AnimTimer_Tick switches to frame 0 to reveal the count.
        m_BigNumber.Load(AppPath() & "gfx\numbers\large\" & aNumber & "b.png", g_WPerc, g_HPerc, Me)
        m_BigNumber.Load(AppPath() & "gfx\howmany\question.png", g_WPerc, g_HPerc, Me)
        m_BigNumber.PlaceInRect(m_BigNumPos)
        m_BigNumber.SetFrame(1)

    End Sub
    ''' <summary>
    ''' Returns one rectangle per image, arranged as a pattern of grid cells: the centre cell for 1,
    ''' the diagonal for 3, the corners plus centre for 5, the whole grid for 9. Other counts shift
    ''' cells by fractions of a cell. For 9 the shared m_ImagePos list itself is returned, so
    ''' callers only read it.
    ''' </summary>
    Private Function CreatePositions(ByVal aNumber As Integer) As List(Of Rectangle)
        Dim aListOfPos As New List(Of Rectangle)
        Dim aWidth As Integer = m_ImagePos(0).Width
        Dim aHeight As Integer = m_ImagePos(0).Height

        Select Case aNumber
            Case 1
                aListOfPos.Add(m_ImagePos(4))

            ' Two images sit on the diagonal, each shifted half a cell right and down; with
            ' 200x130 cells they start at (200,113) and (400,243).
            Case 2
                aListOfPos.Add(New Rectangle(m_ImagePos(0).X + aWidth *
                                                    0.5, m_ImagePos(0).Y + aHeight * 0.5,
                                                    aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(4).X + aWidth *
                                                    0.5, m_ImagePos(4).Y + aHeight * 0.5,
                                                    aWidth, aHeight))

            Case 3
                aListOfPos.Add(m_ImagePos(0))
                aListOfPos.Add(m_ImagePos(4))
                aListOfPos.Add(m_ImagePos(8))
            ' A two-by-two block: the top pair comes from cells 0 and 1 shifted right by 0.3 and
            ' 0.6 of a width and down a quarter height, and the bottom pair from cells 3 and 4
            ' shifted the same way but down three quarters. With 200-wide cells the columns start
            ' at x 160 and 420.
            Case 4
                aListOfPos.Add(New Rectangle(m_ImagePos(0).X + aWidth *
                                                    0.3, m_ImagePos(0).Y +
                                                    aHeight * 0.25, aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(1).X + aWidth *
                                                    0.6, m_ImagePos(1).Y + aHeight *
                                                    0.25, aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(3).X + aWidth *
                                                    0.3, m_ImagePos(3).Y + aHeight *
                                                    0.75, aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(4).X + aWidth * _
                                                    0.6, m_ImagePos(4).Y + aHeight *
                                                    0.75, aWidth, aHeight))

            Case 5
                aListOfPos.Add(m_ImagePos(0))
                aListOfPos.Add(m_ImagePos(2))
                aListOfPos.Add(m_ImagePos(4))
                aListOfPos.Add(m_ImagePos(6))
                aListOfPos.Add(m_ImagePos(8))
            ' Two rows of three, the top lowered a quarter cell and the middle three quarters, so
            ' the pair of rows is centred in the grid's three-cell height with a quarter cell free
            ' above and below.
            Case 6
                aListOfPos.Add(New Rectangle(m_ImagePos(0).X, m_ImagePos(0).Y +
                                                    aHeight * 0.25,
                                                    aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(1).X, m_ImagePos(1).Y +
                                                    aHeight * 0.25,
                                                    aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(2).X, m_ImagePos(2).Y +
                                                    aHeight * 0.25,
                                                    aWidth, aHeight))

                aListOfPos.Add(New Rectangle(m_ImagePos(3).X, m_ImagePos(3).Y +
                                                    aHeight * 0.75, aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(4).X, m_ImagePos(4).Y +
                                                    aHeight * 0.75, aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(5).X, m_ImagePos(5).Y +
                                                    aHeight * 0.75, aWidth, aHeight))
            Case 7
                aListOfPos.Add(m_ImagePos(0))
                aListOfPos.Add(m_ImagePos(1))
                aListOfPos.Add(m_ImagePos(2))
                aListOfPos.Add(m_ImagePos(4))
                aListOfPos.Add(m_ImagePos(6))
                aListOfPos.Add(m_ImagePos(7))
                aListOfPos.Add(m_ImagePos(8))

            ' The top and bottom rows are full; the middle row has two images, from cell 3 shifted
            ' right and cell 5 shifted left by half a cell, both on cell 3's row, closing in on
            ' the centre.
            Case 8

                aListOfPos.Add(m_ImagePos(0))
                aListOfPos.Add(m_ImagePos(1))
                aListOfPos.Add(m_ImagePos(2))

                aListOfPos.Add(New Rectangle(m_ImagePos(3).X + aWidth *
                                                    0.5, m_ImagePos(3).Y,
                                                    aWidth, aHeight))
                aListOfPos.Add(New Rectangle(m_ImagePos(5).X - aWidth *
                                                    0.5, m_ImagePos(3).Y,
                                                    aWidth, aHeight))
                aListOfPos.Add(m_ImagePos(6))
                aListOfPos.Add(m_ImagePos(7))
                aListOfPos.Add(m_ImagePos(8))
            Case 9
                Return m_ImagePos
        End Select

        Return aListOfPos
    End Function
    ''' <summary>
    ''' A count of 1 uses the word's own singular clip, named by the lower-cased plural; any other
    ''' count uses the shared number clip, e.g. 3 gives numbers\3.wav.
    ''' </summary>
    Private Sub LoadNumberSpeech(ByVal aNumber As Integer)

        Dim aFile As String
        If aNumber = 1 Then
            aFile = g_SpeechPath & "singular\" & m_WordData.plural.ToLower & ".wav"
        Else
            aFile = g_SpeechPath & "numbers\" & aNumber.ToString & ".wav"
        End If

        ' The previous clip is closed before opening the new file so only one is held at a time.
        m_NumberSpeech.CloseMedia()
        m_NumberSpeech.OpenMedia(aFile)

    End Sub
    Private Sub LoadWordSfx()

        Dim aFile As String = AppPath() & "sfx\images\" & m_WordData.sfx
        m_WordSfx.CloseMedia()
        m_WordSfx.OpenMedia(aFile)

    End Sub
    Private Sub HowMany_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                                                                                        Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.Close()
            Exit Sub
        End If

    End Sub
    Private Sub HowMany_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                                                                           Handles Me.MouseClick

        ' Picture clicks are checked first, and Exit Sub keeps the same click from also being
        ' taken as an answer.
        For Each aImage As SpriteClass In m_Images
            If aImage.IsUnder(e.X, e.Y) Then
                ' Only the speech path was set in CreateImages, so it is opened here.
                aImage.LoadSpeech(aImage.m_Speech)
                aImage.PlaySpeech()
                Exit Sub
            End If
        Next

        For Each aNumber As SpriteClass In m_InterfaceNumbers
            If aNumber.IsUnder(e.X, e.Y) Then
                ' A number sprite's m_ID is compared with the image count, so each number sprite's
                ' ID must equal the value it shows.
                If aNumber.m_ID = m_Images.Count Then
                    m_CorrectSnd.PlayMedia()
                    LoadNumberSpeech(aNumber.m_ID)

                    ' The 200 ms wait before the first tick lets the correct sound start before
                    ' step 0 reveals the number.
                    AnimTimer.Interval = 200
                    AnimTimer.Start()
                Else
                    m_WrongSnd.PlayMedia()
                End If
            End If
        Next

    End Sub
    Private Sub HowMany_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
                                                                                        Handles Me.MouseMove

        ' All numbers are reset to frame 0 before the hovered one is set to frame 1, so the
        ' highlight follows the cursor and clears when it leaves.
        Me.Cursor = Cursors.Default
        For Each aNumber As SpriteClass In m_InterfaceNumbers
            aNumber.SetFrame(0)
            If aNumber.IsUnder(e.X, e.Y) Then
                aNumber.SetFrame(1)
                Me.Cursor = Cursors.Hand
            End If
        Next

    End Sub
    ''' <summary>
    ''' A state machine keyed on Tag: each step plays a clip and sets Interval to that clip's Length
    ''' plus a gap, so the next step comes only after the clip has played.
    ''' </summary>
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick

        Select Case AnimTimer.Tag

            Case 0
                ' Frame 0 is the number image loaded first in CreateImages, which replaces the
                ' question image.
                m_BigNumber.SetFrame(0)

                LoadNumberSpeech(m_Images.Count)
                AnimTimer.Interval = m_NumberSpeech.Length + 500
                m_NumberSpeech.PlayMedia()
                AnimTimer.Tag = 1

            Case 1

                LoadWordSfx()
                AnimTimer.Interval = m_WordSfx.Length + 300
                m_WordSfx.PlayMedia()
                AnimTimer.Tag = 2

            Case 2
                Dim aFile As String = g_SpeechPath & m_WordData.speech
                ' For more than one image the plural clip is the same name with 2 before the
                ' extension, e.g. cat.wav becomes cat2.wav.
                If m_Images.Count > 1 Then
                    aFile = aFile.Replace(".wav", "2.wav")
                End If

                m_WordSpeech.CloseMedia()
                m_WordSpeech.OpenMedia(aFile)
                AnimTimer.Interval = m_WordSpeech.Length + 100
                AnimTimer.Tag = 3
                m_WordSpeech.PlayMedia()


            ' The last step stops the timer so no step repeats, then hands over to NewGameTimer.
            Case 3
                m_Mascot.m_bVisible = True
                AnimTimer.Stop()
                NewGameTimer.Start()
        End Select

    End Sub
    Private Sub HowMany_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
                                                                        Handles Me.Paint

        ' The draw order sets the layering: background, frame and buttons, number sprites,
        ' pictures, then the large number on top.
        m_Background.Draw(e.Graphics)

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        For Each aNumber As SpriteClass In m_InterfaceNumbers
            aNumber.Draw(e.Graphics)
        Next

        For Each aImage As SpriteClass In m_Images
            aImage.Draw(e.Graphics)
        Next

        m_BigNumber.Draw(e.Graphics)

    End Sub
End Class
