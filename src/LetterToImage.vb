''' <summary>
''' Shows one letter bubble per word from the level word list; clicking a bubble plays the letter
''' sound, then the word, after which the picture replaces the bubble. NewGame places the sprites at
''' random non-overlapping spots, AnimTimer starts the owl and then reveals bubbles one per tick,
''' and SayWordTimer runs the sound-then-word sequence for m_ClickedImage. m_ID is the shared
''' progress flag: 0 means not yet heard, 1 means heard, and once every sprite reaches 1
''' NewGameTimer starts. Clicks are ignored while any of these timers runs.
''' </summary>
Public Class LetterToImage

    ''' <summary>
    ''' Set by MouseClick and read by each SayWordTimer tick.
    ''' </summary>
    Private m_ClickedImage As SpriteClass = Nothing

    Private m_Images As New List(Of SpriteClass)
    Private m_Bubble As New SpriteClass
    Private m_Owl As New SpriteClass

    Private m_NumImages As Integer = 4

    Private m_BgColor As Color = Color.LightBlue

    Private m_BubbleSnd As New MMedia

    Private m_SayWordTimer As New Timer


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "lettertoimage"

    End Sub

    Private Sub LetterToImage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        AddHandler m_SayWordTimer.Tick, AddressOf SayWordTimer_Tick

        LoadLevelWordList(True)

        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()) <> 0)

        LoadGfx()
        LoadSfx()

        SetupForm()

        NewGame()

    End Sub


    Private Sub LoadGfx()

        m_Bubble.Load(AppPath() & "gfx\lettertoimage\bubble.png", g_WPerc, g_HPerc, Me)

        For i As Integer = 0 To 6
            m_Owl.Load(AppPath() & "gfx\lettertoimage\owl" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next

    End Sub


    Private Sub LoadSfx()

        m_BubbleSnd.OpenMedia(AppPath() & "sfx\lettertoimage\bubble.wav")

    End Sub


    Private Sub LetterToImage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        m_SayWordTimer.Stop()
        RemoveHandler m_SayWordTimer.Tick, AddressOf SayWordTimer_Tick

        m_ClickedImage = Nothing

        CleanUpSpriteList(m_Images)

        m_Bubble.CleanUp()
        m_Owl.CleanUp()

        m_BubbleSnd.CloseMedia()

    End Sub


    Private Sub SetupForm()

        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID), False)

        ' Places the owl in the bottom-right corner of the client area.
        m_Owl.SetPos(Me.ClientRectangle.Width - m_Owl.m_Rect.Width, Me.ClientRectangle.Height - m_Owl.m_Rect.Height)

    End Sub


    Public Overrides Sub NewGame()
        Dim numWords As Integer
        Dim tmpWord As WordDataClass
        Dim tmpImage As SpriteClass
        Dim good As Boolean
        Dim imageH As Integer
        Dim useCaps As Boolean

        CleanUpSpriteList(m_Images)

        imageH = Me.ClientRectangle.Height * 0.2

        Dim stackW As Integer = Me.ClientRectangle.Width
        Dim stackH As Integer = Me.ClientRectangle.Height

        Dim imageCounts() As Integer = {4, 6, 10}

        Dim i As Integer

        useCaps = g_Profile.m_Capital(GetMixID()) <> 0

        ' Levels 0, 1 and 2 give 4, 6 and 10 images, level 3 picks one of these at random, and any
        ' other level keeps 10.
        m_NumImages = 10
        If g_Profile.m_Level(GetMixID()) = 0 Then
            m_NumImages = 4
        End If
        If g_Profile.m_Level(GetMixID()) = 1 Then
            m_NumImages = 6
        End If
        If g_Profile.m_Level(GetMixID()) = 2 Then
            m_NumImages = 10
        End If

        If g_Profile.m_Level(GetMixID()) = 3 Then
            m_NumImages = imageCounts(m_Rnd.Next(0, 3))
        End If

        For pNum As Integer = 1 To m_NumImages

            tmpWord = m_WordList.NextWord

            tmpImage = New SpriteClass
            tmpImage.Load(AppPath() & "gfx\images\" & tmpWord.imageStr, g_WPerc, g_HPerc, Me)
            tmpImage.LoadSpeech(g_SpeechPath & tmpWord.speech)
            tmpImage.LoadSound(g_SpeechLetterPath & tmpWord.letterSound(0) & ".wav")

            tmpImage.SetHeight(imageH, True)
            ' 0 marks the image as not yet heard.
            tmpImage.m_ID = 0

            'find unused random pos
            i = 0
            Do


                ' Keeps a margin of one stop-button size at top and left and two at bottom and
                ' right; the button's width and height are used crosswise.
                tmpImage.m_Rect.Y = m_Rnd.Next(m_StopBtn.m_Rect.Width, stackH - tmpImage.m_Rect.Height - (m_StopBtn.m_Rect.Width * 2))
                tmpImage.m_Rect.X = m_Rnd.Next(m_StopBtn.m_Rect.Height, stackW - tmpImage.m_Rect.Width - (m_StopBtn.m_Rect.Height * 2))

                good = True
                If tmpImage.m_Rect.IntersectsWith(m_StopBtn.m_Rect) Then good = False
                If tmpImage.m_Rect.IntersectsWith(m_NextBtn.m_Rect) Then good = False
                For Each tmpSprite As SpriteClass In m_Images
                    If tmpImage.m_Rect.IntersectsWith(tmpSprite.m_Rect) Then
                        good = False
                    End If


                    If Not good Then Exit For
                Next

                ' After 500 failed tries the image shrinks by 5 pixels and the count restarts; at
                ' 5 pixels or less it stays that size and keeps trying.
                i += 1
                If i >= 500 Then
                    If tmpImage.m_Rect.Height > 5 Then
                        tmpImage.SetHeight(tmpImage.m_Rect.Height - 5, True)
                        i = 0
                    End If
                End If

            Loop Until good

            If useCaps Then
                ' The bubble shows the word's first character, upper or lower case per the profile
                ' setting.
                tmpImage.SetText(tmpWord.word.Substring(0, 1).ToUpper, tmpImage.m_Rect, Me)
            Else
                tmpImage.SetText(tmpWord.word.Substring(0, 1).ToLower, tmpImage.m_Rect, Me)
            End If

            ' Hidden until AnimTimer reveals it.
            tmpImage.m_bVisible = False

            m_Images.Add(tmpImage)

        Next

        AnimTimer.Tag = 0
        AnimTimer.Interval = 1000
        AnimTimer.Start()

        Me.Refresh()

    End Sub


    Private Sub LetterToImage_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If AnimTimer.Enabled Or m_SayWordTimer.Enabled Or NewGameTimer.Enabled Then Exit Sub

        For Each sprite As SpriteClass In m_Images
            If sprite.IsUnder(e.X, e.Y, False) Then

                m_ClickedImage = sprite
                m_SayWordTimer.Tag = 0
                ' An interval of 1 starts the sequence on the next tick.
                m_SayWordTimer.Interval = 1
                m_SayWordTimer.Start()
                Exit For

            End If
        Next

    End Sub

    Private Sub LetterToImage_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        For Each sprite As SpriteClass In m_Images
            If sprite.IsUnder(e.X, e.Y, False) Then

                Cursor = Cursors.Hand
                ' Only the bubble under the pointer turns green; each sprite is invalidated so the
                ' colour change is repainted.
                sprite.SetTextColor(Color.Green)
            Else
                sprite.SetTextColor(Color.Black)
            End If
            sprite.Invalidate()
        Next


    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick

        Dim isChanged As Boolean

        Select Case AnimTimer.Tag

            Case 0
                m_Owl.StartAnim(250, Me)
                AnimTimer.Interval = 1000
                AnimTimer.Tag = 1

            Case 1
                ' Spreads the reveals over about a second: 4 images give 1000 / 3 = 333 ms per
                ' tick, 10 give 111 ms; the tick that finds nothing hidden stops the timer.
                AnimTimer.Interval = 1000 / (m_Images.Count - 1)
                isChanged = False
                For Each sprite As SpriteClass In m_Images
                    If Not sprite.m_bVisible Then
                        sprite.m_bVisible = True
                        m_BubbleSnd.PlayMedia(False, False)
                        isChanged = True
                        Me.Refresh()
                        Exit For
                    End If
                Next
                If Not isChanged Then AnimTimer.Stop()

        End Select


    End Sub

    Private Sub SayWordTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim allSpoken As Boolean

        Select Case m_SayWordTimer.Tag

            ' Tag 0 plays the letter sound and waits its length plus 500 ms, tag 1 plays the word,
            ' tag 2 stops and checks progress.
            Case 0
                m_SayWordTimer.Interval = m_ClickedImage.SoundLen + 500
                m_ClickedImage.PlaySound()
                m_SayWordTimer.Tag = 1
            Case 1
                m_SayWordTimer.Interval = m_ClickedImage.SpeechLen + 500
                m_ClickedImage.PlaySpeech()
                ' From now on Paint draws the picture instead of the bubble.
                m_ClickedImage.m_ID = 1
                m_SayWordTimer.Tag = 2
                Me.Refresh()
            Case 2

                m_SayWordTimer.Stop()

                allSpoken = True
                For Each sprite As SpriteClass In m_Images
                    If sprite.m_ID = 0 Then allSpoken = False
                Next

                ' Starts only when no sprite still has m_ID 0; clicking a heard image again
                ' replays it without changing progress.
                If allSpoken Then
                    NewGameTimer.Start()
                End If

        End Select

    End Sub


    Private Sub LetterToImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        e.Graphics.Clear(m_BgColor)

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

        For Each sprite As SpriteClass In m_Images
            If sprite.m_bVisible Then

                ' Heard images show their picture; others show the bubble centred on the image
                ' rectangle with the letter on top.
                If sprite.m_ID = 1 Then

                    sprite.Draw(e.Graphics, False)
                Else
                    m_Bubble.CenterRect(sprite.m_Rect)
                    m_Bubble.Draw(e.Graphics, False)
                    sprite.DrawString(e.Graphics, False)
                End If
            End If
        Next

        ' Drawn last so the owl stays above the images.
        m_Owl.Draw(e.Graphics, False)

    End Sub

End Class
