' Runs a spelling round: a picture of a word is shown with one blank per character, and the player
' clicks letter tiles in the word's order to fill the blanks. NewGame loads the word and picture,
' SetImageLetters renders the partly revealed word under it, and CreateLetterTableFromWord builds
' tiles for the word's letters plus random distractors. m_LetterIndex is the shared position:
' MouseClick checks the clicked tile against the character at that index. AnimTimer, stepping
' through its Tag states, plays the owl and letter sound and advances the index; after the last
' letter it speaks the word and starts NewGameTimer.
Imports System.Media
Imports System.ComponentModel

Public Class SelectLetterToImage
    Inherits GameBaseForm

    Private m_WordData As WordDataClass

    Private m_Letters As New List(Of SpriteClass)
    Private m_Image As New SpriteClass

    Private m_OwlAnim As New SpriteClass

    ''' <summary>
    ''' Number of characters already revealed, which is also the position of the next character the
    ''' player must click; NewGame resets it to 0 for each word.
    ''' </summary>
    Private m_LetterIndex As Integer = 0
    ''' <summary>
    ''' Tile count for the row; NewGame only raises it when a word is longer, so it keeps its
    ''' largest value across rounds, except at level 0, where it is set to the word length.
    ''' </summary>
    Private m_NumLetters As Integer = 6
    Private m_BgColor As Color = Color.FromArgb(219, 249, 244)
    Private m_LetterColor As Color = Color.DarkBlue

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "words"
        m_GameName = "SelectLetterToImage"

    End Sub

    Private Sub CountWithImages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        LoadLevelWordList(True)
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()))

        LoadGfx()
        SetupForm()

        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() + "gfx\selectlettertoimage\background.png", _
                          g_WPerc, g_HPerc, Me)

        ' Load is called once for each of owl0 to owl4 on the same sprite, which StartAnim later
        ' plays.
        For a As Integer = 0 To 4
            m_OwlAnim.Load(AppPath() + "gfx\selectlettertoimage\owl" + a.ToString() + ".png", _
                           g_WPerc, g_HPerc, Me)
        Next
        m_OwlAnim.m_RestartAnim = True
    End Sub

    Private Sub CountWithImages_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The timer is stopped before the sprites its tick handler reads are cleaned up.
        AnimTimer.Stop()
        CleanUpSpriteList(m_Letters)
        m_Image.CleanUp()
        m_OwlAnim.CleanUp()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()), _
                            g_Profile.m_NextBtn(GetMixID()), False, False)

        ToogleCommonExtras(g_Profile.m_Star(GetMixID()), _
                           False)

        m_Background.SetRect(ClientRectangle)

        ' The owl sits in the bottom-right corner, inset by a tenth of its own size.
        m_OwlAnim.SetPos(ClientRectangle.Width - (m_OwlAnim.m_Rect.Width * 1.1), _
                         ClientRectangle.Height - (m_OwlAnim.m_Rect.Height * 1.1))
    End Sub

    Public Overrides Sub NewGame()
        AnimTimer.Interval = 1
        m_Image.CleanUp()
        CleanUpSpriteList(m_Letters)

        m_WordData = m_WordList.NextWord()
        m_LetterIndex = 0

        Dim imagePath As String = AppPath() + "gfx\images\" + m_WordData.imageStr
        m_Image.Load(imagePath, g_WPerc, g_HPerc, Me)

        ' The picture is 40% of the client height, centred horizontally and placed at
        ' m_ITopHeight.
        m_Image.SetHeight(ClientRectangle.Height * 0.4, True)
        m_Image.LoadSpeech(g_SpeechPath + m_WordData.speech)
        m_Image.CenterRectX(ClientRectangle)
        m_Image.SetPos(m_Image.m_Rect.X, m_ITopHeight)

        ' SetImageLetters needs m_LetterIndex reset and the picture already placed, because its
        ' text box starts at the picture's bottom edge.
        SetImageLetters()

        If m_WordData.word.Length > m_NumLetters Then m_NumLetters = m_WordData.word.Length
        CreateLetterTableFromWord()
        Refresh()
    End Sub

    Private Sub CreateLetterTableFromWord()
        If g_Profile.m_Level(GetMixID()) = 0 Then m_NumLetters = m_WordData.word.Length

        ' Tiles share 60% of the width starting at 20%, so the row is centred. Example: client
        ' width 1000 and 6 tiles give w = 100, with tiles at x 200 to 700.
        Dim w As Integer = ClientRectangle.Width * 0.6 / m_NumLetters
        Dim h As Integer = ClientRectangle.Height * 0.2

        Dim x As Integer = ClientRectangle.Width * 0.2
        Dim y As Integer = ClientRectangle.Height * 0.7


        Dim letterNumCounter As Integer = 0
        For k As Integer = 0 To m_WordData.m_Letter.Length - 1
            ' Empty m_Letter entries are skipped; each kept entry becomes a tile whose sound name
            ' comes from letterSound at the same index.
            If m_WordData.m_Letter(k).Length > 0 Then
                Dim letter As String = m_WordData.m_Letter(k).ToLower()
                If g_Profile.m_Capital(GetMixID()) = 1 Then letter = letter.ToUpper()

                AddLetter(letter, m_WordData.letterSound(k), New Rectangle(x, y, w, h))
                letterNumCounter += 1
                x += w
            End If
        Next

        For a As Integer = letterNumCounter To m_NumLetters - 1
            Dim letter As String = ""
            Dim bUniq As Boolean = True

            ' Random letters are redrawn until none matches any of the word's letters, ignoring
            ' case, so a distractor cannot also be a correct answer; distractors are not compared
            ' with each other.
            Do
                letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))
                bUniq = True
                For Each l As String In m_WordData.m_Letter
                    If letter.ToUpper() = l.ToUpper() Then
                        bUniq = False
                        Exit For
                    End If
                Next
            Loop While bUniq = False

            If g_Profile.m_Capital(GetMixID()) = 1 Then letter = letter.ToUpper()
            ' A distractor's sound file is named by its lower-case letter.
            AddLetter(letter, letter.ToLower(), New Rectangle(x, y, w, h))
            letterNumCounter += 1
            x += w
        Next

        ' Text case is applied again to every tile after ShuffleSpriteListPos, so tile text has
        ' the same case that MouseClick compares against.
        ShuffleSpriteListPos(m_Letters)

        Dim sprite As SpriteClass
        For Each sprite In m_Letters
            If g_Profile.m_Capital(GetMixID()) = 1 Then
                sprite.SetText(sprite.m_Text.ToUpper(), True)
            Else
                sprite.SetText(sprite.m_Text.ToLower(), True)
            End If
        Next
    End Sub

    Private Sub AddLetter(ByVal aLetter As String, ByVal aLetterSound As String, ByVal aRect As Rectangle)
        Dim letterSprite As New SpriteClass
        letterSprite.SetRect(aRect)
        letterSprite.SetText(aLetter, aRect, Me)
        letterSprite.SetTextColor(m_LetterColor)
        letterSprite.LoadSpeech(g_SpeechLetterPath + aLetterSound + ".wav")
        m_Letters.Add(letterSprite)
    End Sub

    Private Sub SetImageLetters()
        Dim i As Integer
        Dim str As String = m_WordData.word
        Dim showWord As String = ""
        ' Characters before m_LetterIndex show as themselves and the rest as "_ ". Example: "cat"
        ' with index 1 gives "c_ _ ".
        For i = 0 To str.Length - 1
            If i < m_LetterIndex Then
                showWord += str(i)
            Else
                showWord += "_ "
            End If
        Next
        If g_Profile.m_Capital(GetMixID()) = 1 Then
            showWord = showWord.ToUpper()
        End If

        ' The text box spans the full width and 20% of the client height, directly below the
        ' picture.
        Dim textRect As Rectangle = New Rectangle(0, CInt(m_Image.m_Rect.Bottom), ClientRectangle.Width, ClientRectangle.Height * 0.2)
        m_Image.SetText(showWord, textRect, Me)
        m_Image.SetTextColor(m_LetterColor)

        Dim g As Graphics = CreateGraphics()
        Dim textHeight As Integer = 150
        Dim tempSprite As New SpriteClass

        tempSprite.SetText(m_WordData.word, True)
        ' The font starts at 150 scaled by g_HPerc and shrinks one step at a time until showWord
        ' measures no wider than 70% of the client width; tempSprite only supplies the font for
        ' measuring.
        Do
            tempSprite.SetTextFontSize(textHeight * g_HPerc)
            textHeight -= 1

        Loop While g.MeasureString(showWord, tempSprite.GetTextFont()).ToSize().Width > ClientRectangle.Width * 0.7

        tempSprite.CleanUp()
        g.Dispose()

        ' The loop has stepped textHeight one below the size that fitted.
        m_Image.SetTextFontSize((textHeight + 1) * g_HPerc)
    End Sub

    ''' <summary>
    ''' Hides the text of every letter tile, leaving only the completed word under the picture.
    ''' </summary>
    Private Sub ShowWord()
        Dim sprite As SpriteClass
        For Each sprite In m_Letters
            sprite.m_bTextVisible = False
        Next
        Refresh()
    End Sub

    Private Sub CountWithImages_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Clicks are ignored while either timer runs, so no new letter is accepted in the middle
        ' of a sequence.
        If AnimTimer.Enabled Or NewGameTimer.Enabled Then Exit Sub
        If m_Image.IsUnder(e.X, e.Y, False) Then
            m_Image.PlaySpeech()
            Exit Sub
        End If

        Dim sprite As SpriteClass
        For Each sprite In m_Letters
            If sprite.IsTextUnder(e.X, e.Y, False) Then
                ' The expected character is taken from the word itself at m_LetterIndex, in the
                ' same case the tiles use, and compared with the tile text.
                Dim str As String = m_WordData.word.ToLower()
                If g_Profile.m_Capital(GetMixID()) = 1 Then str = str.ToUpper()
                If sprite.m_Text = str(m_LetterIndex) Then
                    ' Tag 0 with interval 1 starts the owl step on the next tick, while the
                    ' correct sound plays right away.
                    AnimTimer.Tag = 0
                    AnimTimer.Interval = 1
                    AnimTimer.Start()
                    m_CorrectSnd.PlayMedia(False, False)
                    Exit Sub
                Else
                    m_WrongSnd.PlayMedia(False, False)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    Private Sub CountWithImages_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If m_Image.IsUnder(e.X, e.Y, False) Then
            Cursor = Cursors.Hand
            Exit Sub
        End If

        Dim sprite As SpriteClass
        For Each sprite In m_Letters
            ' Every tile is recoloured on each move, green under the pointer and the default
            ' colour otherwise, and only its text area is invalidated to limit repainting.
            If sprite.IsTextUnder(e.X, e.Y, False) Then
                sprite.SetTextColor(Color.Green)

                Cursor = Cursors.Hand
            Else
                sprite.SetTextColor(m_LetterColor)
            End If
            Invalidate(Rectangle.Ceiling(sprite.m_TextRect))
        Next
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick

        ' Tag 0 starts the owl animation and waits 500 ms; Tag 1 stops the timer, which lets
        ' MouseClick accept the next letter unless the word is finished.
        Select Case AnimTimer.Tag
            Case 0
                m_OwlAnim.StartAnim(250, Me)
                AnimTimer.Tag = 1
                AnimTimer.Interval = 500

            Case 1
                AnimTimer.Stop()
                ' Indexes m_Letters by m_LetterIndex, the same counter that walks the word; the
                ' count check keeps it from going past the last tile.
                If m_LetterIndex < m_Letters.Count Then
                    m_Letters(m_LetterIndex).PlaySpeech()
                End If
                m_LetterIndex += 1
                SetImageLetters()
                Refresh()
                ' Once every character is revealed, the tiles are hidden and the timer is
                ' restarted for the word speech; otherwise it stays stopped until the next correct
                ' click.
                If m_LetterIndex = m_WordData.word.Length Then
                    ShowWord()
                    AnimTimer.Tag = 2
                    AnimTimer.Interval = 500
                    AnimTimer.Start()
                End If
            Case 2
                ' Waits for the whole word's speech plus 500 ms before Tag 3 starts NewGameTimer.
                AnimTimer.Interval = CInt(m_Image.SpeechLen() + 500)
                AnimTimer.Tag = 3
                m_Image.PlaySpeech()
                m_Image.m_ID = 0

            Case 3
                AnimTimer.Stop()
                NewGameTimer.Start()

        End Select

    End Sub

    Private Sub CountWithImages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

        ' The picture and its word text are drawn first; tiles draw only their text, and the owl
        ' is drawn last so it stays on top.
        m_Image.Draw(e.Graphics, False)
        m_Image.DrawString(e.Graphics, False)

        Dim sprite As SpriteClass
        For Each sprite In m_Letters
            sprite.DrawString(e.Graphics, False)
        Next
        m_OwlAnim.Draw(e.Graphics, False)
    End Sub


End Class
