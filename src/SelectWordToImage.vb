''' <summary>
''' Runs a word-matching round: the player sees a picture and must click the word below it that
''' names it, out of two, three or six choices. The form loads its graphics and interface once on
''' Load and then calls NewGame, which lays out one image and a grid of word sprites in m_WordAreas.
''' A correct click shows the word under the picture and starts AnimTimer, whose Tag steps through
''' speech, sound and then NewGameTimer, while mouse clicks are ignored. MouseMove highlights the
''' word under the cursor, and Paint draws all sprites in layer order.
''' </summary>
Public Class SelectWordToImage
    Inherits GameBaseForm

    ''' <summary>
    ''' Holds the picture's word while NewGame builds the image, then is advanced once per word box,
    ''' so after layout it points past the target.
    ''' </summary>
    Private m_WordData As WordDataClass


    Private m_Image As New SpriteClass
    Private m_ImageFrame As New SpriteClass
    Private m_CorrectWordArea As New SpriteClass
    Private m_WordAreas As New List(Of SpriteClass)

    Private m_BgColor As Color = Color.LightBlue

    ''' <summary>
    ''' Overwritten by NewGame on every round from the profile level.
    ''' </summary>
    Private m_NumWords As Integer = 3

    Public Sub New()
        InitializeComponent()

        m_GameBaseName = "words"
        m_GameName = "selectwordtoImage"
    End Sub

    Private Sub CountWithImages_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters: LoadGfx must run before SetupForm, which sizes m_Background, and before
        ' NewGame, which sizes m_ImageFrame.
        LoadLevelWordList(True)

        SetLetterPath(g_Profile.m_Capital(GetMixID))

        LoadGfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() & "gfx\" & "selectwordtoimage\" & "background.png", g_WPerc, g_HPerc, Me)
        m_ImageFrame.Load(AppPath() & "gfx\" & "selectwordtoimage\" & "imageframe.png", g_WPerc, g_HPerc, Me)
        LoadMascotAnim("speecha")
    End Sub

    Private Sub CountWithImages_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Stopped first so a pending tick cannot play speech or sound on sprites being released.
        AnimTimer.Stop()
        m_Image.CleanUp()
        m_ImageFrame.CleanUp()
        m_CorrectWordArea.CleanUp()
        CleanUpSpriteList(m_WordAreas)
    End Sub

    Private Sub SetupForm()
        m_Background.SetRect(Me.ClientRectangle)

        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)
        ToogleCommonExtras((g_Profile.m_Star(GetMixID)), g_Profile.m_Mascot(GetMixID))
    End Sub


    Public Overrides Sub NewGame()
        ' Tag 0 makes the first tick after a correct answer play the picture's speech.
        AnimTimer.Tag = 0
        AnimTimer.Interval = 1

        m_Image.CleanUp()
        CleanUpSpriteList(m_WordAreas)
        m_NumWords = 6

        Dim wordSteps() As Integer = {2, 3, 6}

        ' Level 0, 1 and 2 give 2, 3 and 6 words, and level 3 picks one of these at random because
        ' Next(0, 3) returns 0 to 2. Any other level keeps 6.
        If g_Profile.m_Level(GetMixID) = 0 Then m_NumWords = wordSteps(0)
        If g_Profile.m_Level(GetMixID) = 1 Then m_NumWords = wordSteps(1)
        If g_Profile.m_Level(GetMixID) = 2 Then m_NumWords = wordSteps(2)
        If g_Profile.m_Level(GetMixID) = 3 Then m_NumWords = wordSteps(m_Rnd.Next(0, 3))

        ' This word is the answer, because the loop's first box reuses it before advancing the
        ' list.
        m_WordData = m_WordList.NextWord

        Dim path As String = AppPath() & "gfx\images\" & m_WordData.imageStr
        m_Image.Load(path, g_WPerc, g_HPerc, Me)
        m_Image.SetHeight(Me.ClientRectangle.Height * 0.4, True)


        m_Image.LoadSpeech(g_SpeechPath & m_WordData.speech)
        m_Image.LoadSound(AppPath() & "sfx\images\" & m_WordData.sfx)
        m_Image.CenterRectX(Me.ClientRectangle)
        m_Image.SetPos(m_Image.m_Rect.X, Me.ClientRectangle.Height * 0.12)
        ' m_Text is the answer key that MouseClick compares against each word sprite's m_Text.
        m_Image.m_Text = m_WordData.word


        ' The frame is 1.2 times the image height, and the padding centers the image in it: for a
        ' 400 pixel tall image the frame is 480 and padY is 40.
        m_ImageFrame.SetHeight(m_Image.m_Rect.Height * 1.2, True)
        Dim padX As Integer = (m_ImageFrame.m_Rect.Width - m_Image.m_Rect.Width) * 0.5
        Dim padY As Integer = (m_ImageFrame.m_Rect.Height - m_Image.m_Rect.Height) * 0.5
        m_ImageFrame.SetPos(m_Image.m_Rect.X - padX, m_Image.m_Rect.Y - padY)


        Dim row As Integer = 3
        If m_NumWords = 2 Then row = 2
        If m_NumWords = 3 Then row = 3
        If m_NumWords = 6 Then row = 3

        ' For a 1000 pixel wide client with 6 words, boxW is about 267 and x starts at 100, so
        ' three boxes fill the middle 80 percent.
        Dim boxW As Integer = Me.ClientRectangle.Width * 0.8 / row
        Dim boxH As Integer = Me.ClientRectangle.Height * 0.25
        Dim x As Integer = Me.ClientRectangle.Width * 0.1
        Dim y As Integer = Me.ClientRectangle.Height * 0.6

        If m_NumWords = 2 Then
            ' Two boxes span half the width starting at a quarter, so with width 1000 each is 250
            ' wide from x 250 to 750, centered.
            boxW = Me.ClientRectangle.Width * 0.5 / row
            x = Me.ClientRectangle.Width * 0.25
        End If
        If m_NumWords = 6 Then
            boxH = Me.ClientRectangle.Height * 0.18
            y = Me.ClientRectangle.Height * 0.55
        End If


        For i As Integer = 1 To m_NumWords
            Dim rect As New Rectangle(x, y, boxW, boxH)
            Dim sprite As New SpriteClass
            sprite.SetRect(rect)
            sprite.SetText(m_WordData.word, rect, Me)
            sprite.SetTextFontSize(65 * g_HPerc)
            sprite.SetTextColor(Color.DarkBlue)
            m_WordAreas.Add(sprite)
            x = x + boxW
            ' Only the box numbered row wraps to a second line, so 6 words form two rows of three
            ' and fewer words stay on one row.
            If i = row Then
                x = Me.ClientRectangle.Width * 0.1
                y = y + boxH
            End If

            m_WordData = m_WordList.NextWord
        Next

        'randomet geni
        ShuffleSpriteListPos(m_WordAreas)
        For Each s As SpriteClass In m_WordAreas
            ' Text is re-anchored to each sprite's rect after the shuffle, so each label is drawn
            ' at its sprite's current position.
            s.SetTextPos(s.m_Rect.X, s.m_Rect.Y)
        Next

        Refresh()

    End Sub

    Private Sub ShowWord(ByRef aWord As SpriteClass)
        For Each s As SpriteClass In m_WordAreas
            s.m_bTextVisible = False
        Next

        ' Centers the chosen word horizontally under the picture and hides every other word, so
        ' only the answer remains visible.
        aWord.SetTextPos((m_Image.GetMiddleX - aWord.m_Rect.Width * 0.5), m_Image.m_Rect.Bottom)
        aWord.m_bTextVisible = True
        Me.Refresh()
    End Sub

    Private Sub CountWithImages_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Close()
            Exit Sub
        End If
    End Sub


    Private Sub CountWithImages_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Clicks are ignored while the reward sequence is playing.
        If AnimTimer.Enabled Then Return

        If m_Image.IsUnder(e.X, e.Y, False) Then
            m_Image.PlaySpeech()
            Exit Sub
        End If

        For Each sprite As SpriteClass In m_WordAreas
            If sprite.IsTextUnder(e.X, e.Y, False) Then
                If sprite.m_Text = m_Image.m_Text Then
                    ShowWord(sprite)
                    ' The first tick waits for the correct sound plus half a second before the
                    ' speech starts.
                    AnimTimer.Interval = m_CorrectSnd.Length + 500
                    AnimTimer.Start()
                    m_CorrectSnd.PlayMedia(False, False)
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub CountWithImages_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If m_Image.IsUnder(e.X, e.Y, False) Then
            Cursor = Cursors.Hand
            Exit Sub
        End If

        For Each sprite As SpriteClass In m_WordAreas
            If sprite.IsTextUnder(e.X, e.Y, False) Then
                sprite.SetTextColor(Color.Green)
                Cursor = Cursors.Hand
            Else
                sprite.SetTextColor(Color.DarkBlue)
            End If
            ' Each word's text rect is invalidated so the color change is repainted without
            ' redrawing the whole form.
            Invalidate(Rectangle.Ceiling(sprite.m_TextRect))
        Next
    End Sub

    Private Sub AnimTimer_Tick(sender As System.Object, e As System.EventArgs) Handles AnimTimer.Tick
        ' Tag goes 0, 1, 2: speech, then the image sound, each timed to its length plus 500 ms,
        ' then the timer stops and NewGameTimer takes over.
        Select Case AnimTimer.Tag
            Case 0
                AnimTimer.Interval = m_Image.SpeechLen() + 500
                AnimTimer.Tag = 1
                m_Image.PlaySpeech()

            Case 1
                AnimTimer.Interval = m_Image.SoundLen() + 500
                AnimTimer.Tag = 2
                m_Image.PlaySound()

            Case 2
                AnimTimer.Stop()
                NewGameTimer.Start()
        End Select
    End Sub

    ''' <summary>
    ''' Layers are drawn back to front: background, common frame and buttons, image frame, picture
    ''' and its caption, then the word choices.
    ''' </summary>
    Private Sub CountWithImages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        m_Background.Draw(e.Graphics, False)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        m_ImageFrame.Draw(e.Graphics, False)

        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        m_Image.Draw(e.Graphics, False)
        m_Image.DrawString(e.Graphics, False)

        For Each sprite As SpriteClass In m_WordAreas
            sprite.DrawString(e.Graphics, False)
        Next
    End Sub

End Class
