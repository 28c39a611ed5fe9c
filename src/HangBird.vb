''' <summary>
''' A hangman-style word round on a form. Each round shows a picture with the word's letters masked
''' as dashes, and a row of clickable letter tiles made from the word's letters plus random non-word
''' letters. A correct click reveals one hidden position and plays that letter's sound. A wrong
''' click advances the bird's build animation, and when that animation can advance no further, the
''' lose animation plays. m_IsFoundLetter lines up with the word's characters and drives both the
''' dashed text and the win check. AnimTimer's Tag works as a step counter for the end sequences: 0
''' to 2 after a win, 3 to 4 after a loss.
''' </summary>
Public Class HangBird
    Inherits GameBaseForm

    ''' <summary>
    ''' The current round's word. Its word string, m_Letter list, letterSound entries and media
    ''' names are all read from here.
    ''' </summary>
    Private m_WordData As WordDataClass

    Private m_Image As New SpriteClass
    Private m_BuildAnim As New SpriteClass
    Private m_LostAnim As New SpriteClass
    Private m_EndAnim As New SpriteClass
    ''' <summary>
    ''' The bottom tile row. It is rebuilt every round by CreateLetterTableFromWord.
    ''' </summary>
    Private m_LowLetters As New List(Of SpriteClass)
    ''' <summary>
    ''' Holds one flag per character of m_WordData.word, at the same index. A flag turns True once
    ''' that position is revealed.
    ''' </summary>
    Private m_IsFoundLetter As New List(Of Boolean)
    Private m_AnimRect As New Rectangle
    Private m_WordRect As New Rectangle

    Private m_BgColor As Color = Color.White
    Private m_TextColor As Color = Color.FromArgb(47, 67, 89)
    Private m_SelTextColor As Color = Color.FromArgb(83, 160, 50)

    Private m_LetterIndex As Integer = 0
    ''' <summary>
    ''' The tile count. It starts at 10 and only grows: a 12-letter word raises it to 12, and it
    ''' stays 12 for later rounds because nothing lowers it.
    ''' </summary>
    Private m_NumLetters As Integer = 10

    Public Sub New()
        InitializeComponent()

        m_GameBaseName = "words"
        m_GameName = "hangbird"

    End Sub

    ''' <summary>
    ''' LoadGfx runs before SetupForm so the build and end animations have frames before SetupForm
    ''' places them. SetupForm runs before NewGame because NewGame places the lose animation in
    ''' m_AnimRect, which SetupForm computes.
    ''' </summary>
    Private Sub HangBird_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadLevelWordList(True)

        CommonLangList.SetLetterPath(CommonModule.g_Profile.m_Capital(GetMixID()) <> 0)

        LoadGfx()

        SetupForm()

        NewGame()
    End Sub

    Private Sub LoadGfx()
        ' Each Load adds another frame to the same sprite: build0 to build6, then end0 to end7.
        For aID = 0 To 6
            m_BuildAnim.Load(AppPath() & "gfx\hangbird\build" & aID.ToString() & ".gif", g_WPerc, g_HPerc, Me)
        Next

        For aID = 0 To 7
            m_EndAnim.Load(AppPath() & "gfx\hangbird\end" & aID.ToString() & ".gif", g_WPerc, g_HPerc, Me)
        Next

        LoadMascotAnim("speecha")
    End Sub

    Private Sub HangBird_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed
        ' The timer is stopped first so no Tick runs against sprites that are being cleaned up.
        AnimTimer.Stop()

        m_Image.CleanUp()
        m_BuildAnim.CleanUp()
        m_LostAnim.CleanUp()
        m_EndAnim.CleanUp()
        CleanUpSpriteList(m_LowLetters)
    End Sub

    Public Overrides Sub NewGame()
        ' Tag 0 is the first step of the win sequence, so a finished word starts from speech
        ' playback.
        AnimTimer.Tag = 0
        AnimTimer.Interval = 1

        m_Image.CleanUp()
        CleanUpSpriteList(m_LowLetters)
        m_IsFoundLetter.Clear()

        m_WordData = m_WordList.NextWord()

        ' Adds one False flag per character, so the flag list and the word have the same length.
        For Each aLetter As String In m_WordData.word
            m_IsFoundLetter.Add(False)
        Next

        m_LetterIndex = 0

        ' Each round restarts the bird at frame 2, and each wrong guess calls NextFrame from
        ' there.
        m_BuildAnim.SetFrame(2, True)
        m_BuildAnim.m_bVisible = True
        m_EndAnim.m_bVisible = False
        m_LostAnim.m_bVisible = False

        Dim imageStr = AppPath() & "gfx\images\" & m_WordData.imageStr
        m_Image.Load(imageStr, g_WPerc, g_HPerc, Me)
        m_Image.LoadSpeech(g_SpeechPath & m_WordData.speech)
        m_Image.LoadSound(AppPath() & "sfx\images\" & m_WordData.sfx)
        ' The picture goes in the right half, below the top band, and at most 0.2 of the client
        ' height tall.
        m_Image.PlaceInRect(New RectangleF(ClientRectangle.Width * 0.5, m_ITopHeight, ClientRectangle.Width * 0.5, ClientRectangle.Height * 0.2), 0, True)
        m_Image.m_bTextVisible = True
        ' At level 0 the picture is visible from the start. At other levels it stays hidden until
        ' ShowWord reveals it at the end of the round.
        If g_Profile.m_Level(GetMixID()) = 0 Then
            m_Image.m_bVisible = True
        Else
            m_Image.m_bVisible = False
        End If

        ' This has to follow PlaceInRect, because the word text is positioned from m_Image.m_Rect.
        SetImageLetters()

        If m_WordData.word.Length > m_NumLetters Then
            m_NumLetters = m_WordData.word.Length
        End If

        CreateLetterTableFromWord()

        m_LostAnim.CleanUp()

        ' Next(0, 11) picks one of 11 lose sets, numbered 0 to 10. Each set contributes six
        ' frames, and end7 is appended as the final frame.
        Dim aLoseID As Integer = m_Rnd.Next(0, 11)
        For i = 0 To 5
            m_LostAnim.Load(AppPath() & "gfx\hangbird\lose" & aLoseID.ToString() & "_" & i.ToString() & ".gif", g_WPerc, g_HPerc, Me)
        Next
        m_LostAnim.Load(AppPath() & "gfx\hangbird\end7.gif", g_WPerc, g_HPerc, Me)
        m_LostAnim.m_bVisible = False
        m_LostAnim.m_RestartAnim = False

        m_LostAnim.PlaceInRect(m_AnimRect, 0, True)
        ' X is pinned to the side border, the same way SetupForm pins the build and end
        ' animations.
        m_LostAnim.m_Rect.X = m_ISideWidth

        Refresh()
    End Sub

    ''' <summary>
    ''' Tiles span 80% of the width starting at 10%, in a row at 75% of the height that is 15% tall.
    ''' For example, width 800 with 10 tiles gives 64 px tiles from x=80 to x=720. The word's
    ''' non-empty letters come first, then fillers, then the positions are shuffled.
    ''' </summary>
    Private Sub CreateLetterTableFromWord()
        Dim aWidthPart As Integer = Math.Round(Me.ClientRectangle.Width * 0.8 / m_NumLetters)
        Dim aHeightPart As Integer = Math.Round(Me.ClientRectangle.Height * 0.15)

        Dim aStartStrX As Integer = Math.Round(Me.ClientRectangle.Width * 0.1)
        Dim aStartStrY As Integer = Math.Round(Me.ClientRectangle.Height * 0.75)

        Dim aCounter As Integer = 0
        For Each aLetter As String In m_WordData.m_Letter
            If aLetter.Length > 0 Then
                AddLetter(aLetter, New Rectangle(aStartStrX, aStartStrY, aWidthPart, aHeightPart))
                aCounter = aCounter + 1
                aStartStrX = aStartStrX + aWidthPart
            End If
        Next

        For i = aCounter To m_NumLetters - 1
            Dim tmpStr As String = ""
            Dim aIsUnique As Boolean = True
            ' Keeps drawing until the letter is not among the word's letters. Fillers are only
            ' checked against m_Letter, so two fillers can be the same letter.
            Do
                tmpStr = Language.g_Alfabet(m_Rnd.Next(0, Language.g_Alfabet.Count))
                aIsUnique = True
                For Each aLetter As String In m_WordData.m_Letter
                    If tmpStr = aLetter Then
                        aIsUnique = False
                        Exit For
                    End If
                Next
            Loop Until aIsUnique = True
            ' Case is applied after the uniqueness check, so the comparison uses the alphabet
            ' entry as stored.
            If CommonModule.g_Profile.m_Capital(GetMixID()) = 1 Then
                tmpStr = tmpStr.ToUpper()
            End If

            AddLetter(tmpStr, New Rectangle(aStartStrX, aStartStrY, aWidthPart, aHeightPart))
            aCounter = aCounter + 1
            aStartStrX = aStartStrX + aWidthPart
        Next

        ' Shuffling positions stops the word's letters from sitting in order at the left of the
        ' row.
        ShuffleSpriteListPos(m_LowLetters)

        ' This second pass applies capital mode to the word's own letters too, not only to the
        ' fillers.
        For Each aSprite As SpriteClass In m_LowLetters
            If CommonModule.g_Profile.m_Capital(GetMixID()) = 1 Then
                aSprite.m_Text = aSprite.m_Text.ToUpper()
            End If
            aSprite.SetText(aSprite.m_Text, True)
        Next
    End Sub

    Private Sub AddLetter(ByVal aLetter As String, ByVal aRect As Rectangle)
        Dim aSprite As New SpriteClass
        aSprite.SetRect(aRect)
        aSprite.SetText(aLetter, aRect, Me)
        aSprite.SetTextColor(m_TextColor)

        m_LowLetters.Add(aSprite)
    End Sub

    ''' <summary>
    ''' Builds the masked word: for "cat" with only index 1 found, the text is "-a-". The text box
    ''' is 2.5 times the image width, centered under the image and 10*g_HPerc below it. It is
    ''' shifted left if it would cross the right side border.
    ''' </summary>
    Private Sub SetImageLetters()
        Dim aString As String = m_WordData.word
        Dim aText As String = ""
        For i = 0 To aString.Length - 1
            If m_IsFoundLetter(i) = True Then
                aText = aText & aString.Chars(i)
            Else
                aText = aText & "-"
            End If
        Next

        m_WordRect = Rectangle.Round(m_Image.m_Rect)
        m_WordRect.Height = Math.Round(Me.ClientRectangle.Height * 0.2)
        m_WordRect.Width = Math.Round(m_Image.m_Rect.Width * 2.5)
        m_WordRect.X = Math.Round(m_Image.m_Rect.X + m_Image.m_Rect.Width * 0.5 - (m_WordRect.Width * 0.5))
        m_WordRect.Y = Math.Round(m_Image.m_Rect.Bottom + 10 * g_HPerc)
        If m_WordRect.Right > ClientRectangle.Width - m_ISideWidth Then
            m_WordRect.X = ClientRectangle.Width - m_ISideWidth - m_WordRect.Width
        End If

        m_Image.SetText(aText, m_WordRect, Me)
        m_Image.SetTextColor(m_TextColor)
        m_Image.SetTextAlignment(StringAlignment.Center, StringAlignment.Center)
    End Sub

    Private Sub ShowWord()
        ' Marks every position found, so the full word shows and IsGameOver would report true.
        For i = 0 To m_WordData.word.Length - 1
            m_IsFoundLetter(i) = True
        Next

        SetImageLetters()

        ' Hides the tile letters so the row shows nothing more to pick once the round ends.
        For Each aSprite As SpriteClass In m_LowLetters
            aSprite.m_bTextVisible = False
        Next

        m_Image.m_bVisible = True
        Refresh()
    End Sub

    Private Sub SayLetters()
    End Sub

    ''' <summary>
    ''' Returns the first position that holds this letter and is not yet found, or -1 if there is
    ''' none. Repeated letters therefore take one click each: in "noon", clicking "o" reveals index
    ''' 1 and then index 2.
    ''' </summary>
    Private Function IsHiddenLetter(ByVal aLetter As String, ByVal aWord As String) As Integer
        Dim aIndex As Integer = 0
        For Each alet As String In aWord
            If aLetter = alet Then
                If m_IsFoundLetter(aIndex) = False Then
                    Return aIndex
                End If
            End If
            aIndex = aIndex + 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' True only when every flag is set. An empty flag list also returns True.
    ''' </summary>
    Private Function IsGameOver() As Boolean
        For Each aBool In m_IsFoundLetter
            If aBool = False Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub HangBird_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Clicks are ignored while either timer runs, so end sequences cannot be interrupted.
        If AnimTimer.Enabled = True Then Return

        If NewGameTimer.Enabled = True Then Return

        ' Clicking the bird or the picture replays the word's speech instead of guessing.
        If m_BuildAnim.IsUnder(e.X, e.Y, False) OrElse m_Image.IsUnder(e.X, e.Y, False) Then
            m_Image.PlaySpeech()
            Return
        End If

        ' Only the first tile under the pointer is handled. A tile stays clickable after a hit, so
        ' clicking it again reveals the next repeat of that letter or counts as wrong if none is
        ' left.
        For Each aSprite As SpriteClass In m_LowLetters
            If aSprite.IsTextUnder(e.X, e.Y, False) Then
                Dim aWord As String = m_WordData.word
                Dim aIndex As Integer = IsHiddenLetter(aSprite.m_Text, aWord)
                If aIndex >= 0 Then
                    m_IsFoundLetter(aIndex) = True

                    ' The sound is picked by word position, so letterSound has to line up index by
                    ' index with the word's characters.
                    m_CorrectSnd.OpenMedia(g_SpeechLetterPath & m_WordData.letterSound(aIndex) & ".wav")
                    m_CorrectSnd.PlayMedia(False, False)

                    SetImageLetters()
                    Refresh()

                    If IsGameOver() Then
                        ShowWord()
                        ' The first tick waits for the letter sound plus 500 ms, then step 0 plays
                        ' the word's speech.
                        AnimTimer.Interval = m_CorrectSnd.Length() + 500
                        AnimTimer.Start()
                    End If
                Else
                    m_WrongSnd.OpenMedia(AppPath() & "sfx\hangbird\wrong.wav")
                    m_WrongSnd.PlayMedia(False, False)
                    ' When NextFrame returns False, the bird is swapped for the lose animation,
                    ' and step 3 starts after 500 ms.
                    If m_BuildAnim.NextFrame(True, True) = False Then
                        m_BuildAnim.m_bVisible = False
                        m_LostAnim.m_bVisible = True
                        AnimTimer.Tag = 3
                        AnimTimer.Interval = 500
                        AnimTimer.Start()
                    End If
                End If

                Exit For
            End If
        Next
    End Sub

    Private Sub HangBird_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' The picture is clickable for speech, so hovering it shows the hand cursor without
        ' checking any tiles.
        If m_Image.IsUnder(e.X, e.Y, False) Then
            Cursor = Cursors.Hand
            Exit Sub
        End If

        For Each aSprite As SpriteClass In m_LowLetters
            If aSprite.IsTextUnder(e.X, e.Y, False) Then
                aSprite.SetTextColor(m_SelTextColor)
                Cursor = Cursors.Hand
            Else
                aSprite.SetTextColor(m_TextColor)
            End If

            ' Only each tile's text area is invalidated, so hovering repaints the tiles and not
            ' the whole form.
            Me.Invalidate(Rectangle.Ceiling(aSprite.m_TextRect))
        Next
    End Sub

    ''' <summary>
    ''' Each step sets the delay for the next one from the media it just started. The win path is 0:
    ''' speech, then wait speech length plus 500 ms; 1: sound, then wait sound length plus 500 ms;
    ''' 2: stop and start NewGameTimer. The loss path is 3: hanged sound and lose animation at 250
    ''' ms per frame; 4: reveal the word and start NewGameTimer after 2000 ms with Tag 3.
    ''' </summary>
    Private Sub AnimTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        Select Case AnimTimer.Tag
            Case 0
                AnimTimer.Interval = m_Image.SpeechLen() + 500
                AnimTimer.Tag = 1
                m_Image.PlaySpeech()
                m_Image.m_ID = 0
            Case 1
                AnimTimer.Interval = m_Image.SoundLen() + 500
                AnimTimer.Tag = 2
                m_Image.PlaySound()
            Case 2
                AnimTimer.Stop()
                NewGameTimer.Start()
            Case 3
                m_WrongSnd.OpenMedia(AppPath() & "sfx\hangbird\hanged.wav")
                m_WrongSnd.PlayMedia(False, False)
                m_LostAnim.StartAnim(250, Me)
                AnimTimer.Tag = 4
                ' The wait covers the whole lose animation plus a margin: with 7 frames it is
                ' 250*7+500 = 2250 ms.
                AnimTimer.Interval = 250 * m_LostAnim.GetNumFrames() + 500
            Case 4
                AnimTimer.Stop()
                ShowWord()
                NewGameTimer.Interval = 2000
                NewGameTimer.Tag = 3
                NewGameTimer.Start()
        End Select
    End Sub

    Private Sub HangBird_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Drawing order sets the layers: animations first, then the picture and word, then the
        ' tiles, with the common frame and buttons on top.
        e.Graphics.Clear(m_BgColor)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        m_BuildAnim.Draw(e.Graphics, False)
        m_LostAnim.Draw(e.Graphics, False)
        m_EndAnim.Draw(e.Graphics, False)

        m_Image.Draw(e.Graphics, False)
        m_Image.DrawString(e.Graphics, False)
        For Each aSprite As SpriteClass In m_LowLetters
            aSprite.DrawString(e.Graphics, False)
        Next

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID()) <> 0, g_Profile.m_Mascot(GetMixID()) <> 0)

        ' The bird stands in the left half, between the top band and the letter row at 0.75H.
        m_AnimRect = New Rectangle(CInt(m_ISideWidth), CInt(m_ITopHeight), _
            CInt(ClientRectangle.Width * 0.5 - m_ISideWidth), CInt(ClientRectangle.Height * 0.75 - m_ITopHeight))
        m_BuildAnim.PlaceInRect(m_AnimRect, 0, True)
        ' PlaceInRect centers the sprite, so X is reset to pin the animation to the left border.
        m_BuildAnim.m_Rect.X = m_ISideWidth
        m_EndAnim.PlaceInRect(m_AnimRect, 0, True)
        m_EndAnim.m_Rect.X = m_ISideWidth
        m_EndAnim.m_bVisible = False
    End Sub

End Class
