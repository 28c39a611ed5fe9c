' Runs a word-to-picture matching round: four, six or eight word pictures are laid out in two
' rows, one is chosen at random and its word is written in green on the easel, and the player
' clicks the matching picture. NewGame builds the grid through LoadImagesToPositions and then
' calls SetupCorrectWord, which must come second because it picks from the finished m_Images list.
' AnimTimer drives a small state machine through its Tag: 3 speaks the word at round start, and 0
' to 2 play the success sequence before NewGameTimer is started. m_CorrectId and the m_ID flags (1
' for the target, 0 otherwise) are the shared state that the click, timer and speech handlers
' read.
Imports System.Media
Imports System.ComponentModel

Public Class SelectImageToWord
    Inherits GameBaseForm

    Private m_Easel As New SpriteClass
    Private m_Images As New List(Of SpriteClass)
    ''' <summary>
    ''' Picture count for the current round; NewGame overwrites it from the profile level before any
    ''' layout runs.
    ''' </summary>
    Private m_NumImages As Integer = 4
    ''' <summary>
    ''' Index into m_Images of the picture whose word is on the easel; it is -1 between NewGame's
    ''' reset and SetupCorrectWord, so anything that indexes m_Images with it must run after that.
    ''' </summary>
    Private m_CorrectId As Integer = -1
    Private m_BgColor As Color = Color.Wheat

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "words"
        m_GameName = "selectimagetoword"

    End Sub

    Private Sub SelectImageToWord_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        LoadLevelWordList(True)
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()))

        LoadGfx()
        SetupForm()

        NewGame()
        ' Replaces the interval NewGame just set on the running timer, so the first spoken prompt
        ' waits for the mascot's speech plus one second instead.
        AnimTimer.Interval = CInt(m_Mascot.SpeechLen() + 1000)
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() + "gfx\selectimagetoword\background.png", _
                          g_WPerc, g_HPerc, Me)

        m_Easel.Load(AppPath() + "gfx\selectimagetoword\easel.png", _
                     g_WPerc, g_HPerc, Me)

        LoadMascotAnim("wow")
    End Sub

    Private Sub SelectImageToWord_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_Easel.CleanUp()
        CleanUpSpriteList(m_Images)
        m_WordList.CleanUp()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()), _
                            g_Profile.m_NextBtn(GetMixID()), False, False)

        ToogleCommonExtras(g_Profile.m_Star(GetMixID()), _
                           g_Profile.m_Mascot(GetMixID()))

        m_Easel.m_Rect.X = 1025 * g_WPerc
        ' Sits the easel above the bottom edge with a gap of one tenth of its own height.
        m_Easel.m_Rect.Y = ClientRectangle.Height - (m_Easel.m_Rect.Height * 1.1)
    End Sub

    Public Overrides Sub SetupMascot()
        ' Sizes the mascot to 22% of the client height with its top at 75%, near the left edge.
        m_Mascot.SetHeight(ClientRectangle.Height * 0.22, True)
        m_Mascot.m_Rect.Y = ClientRectangle.Height * 0.75

        m_Mascot.m_Rect.X = 50 * g_WPerc
    End Sub

    Public Overrides Sub NewGame()
        CleanUpSpriteList(m_Images)
        m_CorrectId = -1

        m_NumImages = 8
        Dim imageCounts() As Integer = {4, 6, 8}

        ' Levels 0 to 2 map to 4, 6 and 8 pictures; level 3 picks one of the three at random,
        ' since Next(0, 3) yields 0, 1 or 2; any other level keeps the default of 8.
        If g_Profile.m_Level(GetMixID()) = 0 Then m_NumImages = imageCounts(0)
        If g_Profile.m_Level(GetMixID()) = 1 Then m_NumImages = imageCounts(1)
        If g_Profile.m_Level(GetMixID()) = 2 Then m_NumImages = imageCounts(2)
        If g_Profile.m_Level(GetMixID()) = 3 Then m_NumImages = imageCounts(m_Rnd.Next(0, 3))

        LoadImagesToPositions()
        SetupCorrectWord()

        ' Tag 3 makes the first tick speak the target word; waiting one second, plus any help
        ' speech still playing, keeps the two voices from overlapping.
        AnimTimer.Tag = 3
        AnimTimer.Interval = 1000
        If m_HelpSpeech.IsPlaying() Then
            AnimTimer.Interval += m_HelpSpeech.Length()
        End If
        AnimTimer.Start()
        Refresh()
    End Sub

    Private Sub LoadImagesToPositions()
        Dim placedCount As Integer = 0
        ' There are two rows in every case: 4, 6 and 8 pictures give 2, 3 and 4 columns.
        Dim cols As Integer = m_NumImages * 0.5

        Dim placeRect As Rectangle
        ' Each count has its own area; for four pictures the area starts just under the stop
        ' button.
        If m_NumImages = 4 Then placeRect = New Rectangle(150 * g_WPerc, _
                                                           m_StopBtn.m_Rect.Bottom, _
                                                           800 * g_WPerc, _
                                                           700 * g_HPerc)
        If m_NumImages = 6 Then placeRect = New Rectangle(100 * g_WPerc, _
                                                           200 * g_HPerc, _
                                                           900 * g_WPerc, _
                                                           500 * g_HPerc)
        If m_NumImages = 8 Then placeRect = New Rectangle(25 * g_WPerc, _
                                                           150 * g_HPerc, _
                                                           1000 * g_WPerc, _
                                                           600 * g_HPerc)

        Dim w As Integer, h As Integer

        ' Gaps are 5% of the area on each axis, with one more gap than columns across and three
        ' gaps down for two rows. Example with g_WPerc = 1 and four pictures: width 800, gap 40,
        ' so w = (800 - 3 * 40) / 2 = 340.
        Dim offsetX As Integer = placeRect.Width * 0.05
        Dim offsetY As Integer = placeRect.Height * 0.05

        w = (placeRect.Width - ((cols + 1) * offsetX)) / cols
        h = (placeRect.Height - (3 * offsetY)) / 2
        Dim startX As Integer = placeRect.X + offsetX
        Dim startY As Integer = placeRect.Y + offsetY
        Dim nextRect As Rectangle
        Dim newWord As WordDataClass
        Dim newImage As SpriteClass
        For a As Integer = 1 To m_NumImages
            nextRect = New Rectangle(startX, startY, w, h)

            newWord = m_WordList.NextWord()
            newImage = New SpriteClass
            ' Each picture takes the next word from m_WordList, with its text hidden and m_ID 0
            ' until SetupCorrectWord marks one.
            CommonLangList.LoadWordImage(newWord, Me, newImage)
            newImage.PlaceInRect(nextRect, 0, True)
            newImage.SetText(newWord.word, True)
            newImage.m_bTextVisible = False
            newImage.m_ID = 0
            m_Images.Add(newImage)

            startX += w + offsetX
            placedCount += 1
            ' After the first row fills, placement drops one row and returns to the left;
            ' placedCount is not reset, so this fires once, which is what two rows need.
            If placedCount = cols Then
                startY += h + offsetY
                startX = placeRect.X + offsetX
            End If
        Next
    End Sub

    Private Sub SetupCorrectWord()
        ' Next(0, Count) returns any valid index, so any picture in the grid can become the
        ' target.
        m_CorrectId = m_Rnd.Next(0, m_Images.Count)
        Dim correctImg As SpriteClass = m_Images(m_CorrectId)

        Dim w As Integer = 290 * g_HPerc
        Dim h As Integer = 250 * g_HPerc
        Dim x As Integer = m_Easel.GetMiddleX() - (w * 0.5)
        Dim y As Integer = 320 * g_HPerc
        correctImg.m_ID = 1

        ' Keeps the picture's own word text but moves it into a box centred on the easel, so the
        ' word appears on the easel while the picture stays in the grid.
        correctImg.SetText(correctImg.m_Text, _
                           New RectangleF(x, y, w, h), Me)
        correctImg.SetTextFontSize(65 * g_HPerc)
        correctImg.SetTextColor(Color.FromArgb(110, 180, 60))
        correctImg.m_bTextVisible = True
    End Sub

    Private Sub SayCorrectWord()
        ' Needs m_CorrectId set by SetupCorrectWord; it is called both from the timer at round
        ' start and from clicks on empty space.
        Dim correctImg As SpriteClass = m_Images(m_CorrectId)
        correctImg.PlaySpeech()
    End Sub

    Private Sub SelectImageToWord_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim img As SpriteClass
        For Each img In m_Images
            ' The hand cursor is set whenever any picture is under the pointer; this handler does
            ' not set it back.
            If img.IsUnder(e.X, e.Y, False) Then
                Cursor = Cursors.Hand
            End If
        Next
    End Sub

    Private Sub SelectImageToWord_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim img As SpriteClass
        For Each img In m_Images
            ' Only the first picture under the click counts. The target starts the timer at once
            ' with Tag 0, which the Tag 3 tick left armed; any other picture only plays the wrong
            ' sound.
            If img.IsUnder(e.X, e.Y, False) Then
                If img.m_ID = 1 Then
                    AnimTimer.Interval = 1
                    AnimTimer.Start()
                    Return
                Else
                    m_WrongSnd.PlayMedia(False, False)
                    Return
                End If
            End If
        Next

        ' A click elsewhere repeats the word, but not while either timer runs or when it lands on
        ' the mascot or the stop and next buttons.
        If AnimTimer.Enabled = False And NewGameTimer.Enabled = False Then
            If m_Mascot.IsUnder(e.X, e.Y, False) = False Then
                If m_StopBtn.IsUnder(e.X, e.Y, False) = False AndAlso m_NextBtn.IsUnder(e.X, e.Y, False) = False Then
                    SayCorrectWord()
                End If
            End If
        End If
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        Dim correctImg As SpriteClass = m_Images(m_CorrectId)

        ' Tag 3 runs once per round and leaves Tag 0 armed for the correct click; steps 0 to 2
        ' then chain, each interval sized to the sound just started so it finishes before the next
        ' step.
        Select Case AnimTimer.Tag
            Case 0
                'correct image clicked
                AnimTimer.Interval = CInt(m_CorrectSnd.Length() + 100)
                AnimTimer.Tag = 1
                m_CorrectSnd.PlayMedia(False, False)
                Dim img As SpriteClass
                For Each img In m_Images
                    ' Pictures other than the target are hidden and the target is centred in the
                    ' client area.
                    If img.m_ID = 0 Then
                        img.m_bVisible = False
                    Else
                        img.CenterRect(ClientRectangle)
                    End If
                Next

            Case 1
                AnimTimer.Interval = CInt(correctImg.SpeechLen() + 100)
                AnimTimer.Tag = 2
                correctImg.PlaySpeech()

            Case 2
                AnimTimer.Stop()
                NewGameTimer.Start()

            Case 3
                AnimTimer.Stop()
                AnimTimer.Tag = 0

                SayCorrectWord()

        End Select
        Refresh()
    End Sub

    Private Sub SelectImageToWord_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Drawing order sets the layering: background, easel, common frame and buttons, then the
        ' pictures with their text last so the easel word is drawn over the easel.
        m_Background.Draw(e.Graphics, False)
        m_Easel.Draw(e.Graphics, False)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim img As SpriteClass
        For Each img In m_Images
            img.Draw(e.Graphics, False)
            img.DrawString(e.Graphics, False)
        Next
    End Sub
End Class
