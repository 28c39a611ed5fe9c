''' <summary>
''' Runs a missing-letter word game: NewGame lays out a grid of word pictures, blanks one letter in
''' each caption, builds a row of letter bubbles holding every missing letter plus distinct random
''' extras, and marks the first unfinished word in orange. A click on the right letter starts
''' AnimTimer, which uses its Tag as a three-step state (letter sound, word speech, advance) and
''' fills in the word. m_WordIndex is shared by SetNextWord, the click handler and the timer, and -1
''' means no blanked word remains. When every word is finished, NewGameTimer is started.
''' </summary>
Public Class OneLetterMissing
    Inherits earlyyearsmix.GameBaseForm

    Private m_Images As List(Of SpriteClass) = New List(Of SpriteClass)()
    Private m_Letters As List(Of SpriteClass) = New List(Of SpriteClass)()
    ''' <summary>
    ''' Filled in the same loop as m_Images, so the same index gives a picture's word data;
    ''' AnimTimer_Tick relies on this.
    ''' </summary>
    Private m_Words As List(Of WordDataClass) = New List(Of WordDataClass)()
    Private m_LetterBubble As SpriteClass = New SpriteClass()
    Private m_NumImages As Integer = 4
    ''' <summary>
    ''' Total bubbles in the letter row; when there are at least this many images, no random extras
    ''' are added.
    ''' </summary>
    Private m_NumLetters As Integer = 8
    ''' <summary>
    ''' Index into m_Images of the word being solved, or -1 once no caption still holds an
    ''' underscore.
    ''' </summary>
    Private m_WordIndex As Integer = 0

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "onelettermissing"
    End Sub

    Private Sub OneLetterMissing_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' This runs before NewGame, which takes its words from m_WordList.NextWord.
        LoadLevelWordList(True)

        'set capitals
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()))

        LoadGfx()

        SetupForm()

        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_LetterBubble.Load(AppPath() + "gfx\onelettermissing\bubble.png", g_WPerc, g_HPerc, Me)
        LoadMascotAnim("speecha")
        BackColor = Color.FromArgb(219, 249, 244)
    End Sub

    Private Sub OneLetterMissing_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        CleanUpSpriteList(m_Images)
        CleanUpSpriteList(m_Letters)
        m_LetterBubble.CleanUp()
        m_WordList.CleanUp()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)

        ToogleCommonButtons((g_Profile.m_GameStopBtn(GetMixID())), (g_Profile.m_NextBtn(GetMixID())), False, True)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID()), g_Profile.m_Mascot(GetMixID()))
    End Sub

    Public Overrides Sub NewGame()

        ' Old sprites and words are released first, so each round starts with empty lists.
        CleanUpSpriteList(m_Images)
        CleanUpSpriteList(m_Letters)
        m_Words.Clear()

        ' 10 is kept for any level other than 0 to 3.
        m_NumImages = 10
        Dim ImageCounts() As Integer = {4, 6, 8}

        If g_Profile.m_Level(GetMixID()) = 0 Then
            m_NumImages = 4
            m_NumLetters = 4
        End If

        If g_Profile.m_Level(GetMixID()) = 1 Then
            m_NumImages = 6
        End If

        If g_Profile.m_Level(GetMixID()) = 2 Then
            m_NumImages = 8
        End If

        If g_Profile.m_Level(GetMixID()) = 3 Then
            ' Next(0, 3) returns 0, 1 or 2, so level 3 picks 4, 6 or 8 images at random.
            m_NumImages = ImageCounts(m_Rnd.Next(0, 3))
        End If

        ' The order matters: ReplaceOneLetter needs the loaded images, CreateLetterTable reads the
        ' m_ID and m_Sound they set, and SetNextWord needs the blanked captions.
        LoadImagesToPositions()

        If g_Profile.m_Level(GetMixID()) = 2 Then
            ReplaceOneLetter(True)
        Else
            ReplaceOneLetter(False)
        End If

        CreateLetterTable()

        SetNextWord()

        Refresh()
    End Sub

    Private Sub LoadImagesToPositions()
        Dim RowIndex As Integer = 0
        ' Half the images go in each row, giving two rows. For example, a width of 1000 with 8
        ' images gives NumPerRow 4, w 125, ww 62, Rw 686 and Sx 157.
        Dim NumPerRow As Integer = CInt(m_NumImages * 0.5)

        Dim w As Integer = CInt(Me.ClientRectangle.Width * 0.5 / NumPerRow)
        ' With only four images, a 35% share of the width keeps the two small rows from spreading
        ' too far.
        If m_NumImages = 4 Then
            w = CInt(Me.ClientRectangle.Width * 0.35 / NumPerRow)
        End If
        Dim ww As Integer = CInt(w * 0.5)
        Dim Rw As Integer = CInt(w * NumPerRow + (NumPerRow - 1) * ww)
        Dim Sx As Integer = CInt((Me.ClientRectangle.Width * 0.5) - Rw * 0.5)
        Dim Sy As Integer = CInt(m_ITopHeight)
        Dim h As Integer = CInt(Me.ClientRectangle.Height * 0.25)

        ' Each next row starts 1.4 times the image height lower, which leaves room under each
        ' picture for the caption placed by ReplaceOneLetter.
        For i As Integer = 1 To m_NumImages
            Dim PosR As Rectangle = New Rectangle(Sx, Sy, w, h)
            Dim WordData As WordDataClass = m_WordList.NextWord()
            Dim Sprite As SpriteClass = New SpriteClass()
            m_Words.Add(WordData)
            CommonLangList.LoadWordImage(WordData, Me, Sprite)
            Sprite.PlaceInRect(PosR, 0, True)

            m_Images.Add(Sprite)

            Sx += w + ww
            RowIndex += 1

            If RowIndex = NumPerRow Then
                RowIndex = 0
                Sy = CInt(Sy + (h * 1.4))
                Sx = CInt((Me.ClientRectangle.Width * 0.5) - Rw * 0.5)
            End If

        Next
    End Sub

    Private Sub ReplaceOneLetter(ByVal aRandomPos As Boolean)

        ' Only level 2 blanks a random position; every other level blanks the first letter. For
        ' example, "cat" with Index 0 becomes "_at".
        For Each Sprite As SpriteClass In m_Images
            Dim R As RectangleF = Sprite.m_Rect
            Dim BlankedWord As String = ""
            Dim Index As Integer = 0

            If aRandomPos Then
                ' The upper bound of Next is exclusive, so the index runs from 0 to Length - 2 and
                ' the last letter is never chosen.
                Index = m_Rnd.Next(0, Sprite.m_Text.Length - 1)
            End If

            For i As Integer = 0 To Sprite.m_Text.Length - 1
                If i = Index Then
                    BlankedWord += "_"
                Else
                    BlankedWord += Sprite.m_Text.Chars(i)
                End If
            Next

            ' The caption box is 20% wider than the image and centred on it. A 100-wide image
            ' gives TmpW 20, width 120, and X moved left by 10.
            Dim TmpW As Integer = CInt(R.Width * 0.2)

            R.Width = R.Width * 1.2
            R.X = R.X - (TmpW * 0.5)

            R.Height = R.Height * 0.35

            ' m_ID keeps the blanked position and m_Sound keeps the full word, so m_Sound(m_ID)
            ' later gives the missing letter.
            Sprite.m_ID = Index
            Sprite.m_Sound = Sprite.m_Text
            Sprite.SetText(BlankedWord, R, Me)
            Sprite.m_TextRect.Y = Sprite.m_Rect.Bottom
        Next

    End Sub

    Private Sub CreateLetterTable()
        Dim MaxW As Integer = CInt(Me.ClientRectangle.Width * 0.8)

        If g_Profile.m_Level(GetMixID()) = 0 Then
            MaxW = CInt(Me.ClientRectangle.Width * 0.5)
        End If

        ' For example, a width of 1000 with 8 letters gives MaxW 800, Wr 100 and Sx 100. At level
        ' 0 with 4 letters, it gives MaxW 500, Wr 125 and Sx 250.
        Dim Wr As Integer = CInt(MaxW / m_NumLetters)
        Dim Hr As Integer = CInt(Me.ClientRectangle.Height * 0.1)
        Dim Sx As Integer = CInt((Me.ClientRectangle.Width - MaxW) * 0.5)
        Dim Sy As Integer = CInt(Me.ClientRectangle.Height * 0.82)
        Dim Cc As Integer = 0

        ' The answer letters come first, one per image, and are not checked against each other, so
        ' two words missing the same letter add that letter twice.
        For Each Sprite As SpriteClass In m_Images
            AddLetter(Sprite.m_Sound(Sprite.m_ID), New Rectangle(Sx, Sy, Wr, Hr))
            Cc += 1
            Sx += Wr
        Next

        'get a random letter
        For i As Integer = Cc To m_NumLetters - 1
            Dim Letter As String = ""
            Dim LetterOk As Boolean = True
            ' A letter is drawn again until it matches no bubble already added. This needs
            ' g_Alfabet to hold enough distinct letters, or the loop does not end.
            Do
                Letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))
                LetterOk = True
                If g_Profile.m_Capital(GetMixID()) = 1 Then
                    Letter = Letter.ToUpper()
                End If
                For Each LetterSpr As SpriteClass In m_Letters
                    If Letter = LetterSpr.m_Text Then
                        LetterOk = False
                        Exit For
                    End If
                Next
            Loop While Not LetterOk
            AddLetter(Letter, New Rectangle(Sx, Sy, Wr, Hr))
            Cc += 1
            Sx += Wr
        Next

        'randomize the positions
        ShuffleSpriteListPos(m_Letters)

        For Each SprLetter As SpriteClass In m_Letters
            If g_Profile.m_Capital(GetMixID()) = 1 Then
                SprLetter.m_Text = SprLetter.m_Text.ToUpper()
            End If
            SprLetter.SetText(SprLetter.m_Text, True)
        Next
    End Sub

    Private Sub AddLetter(ByVal aLetter As String, ByVal aRect As Rectangle)
        Dim Sprite As SpriteClass = New SpriteClass()

        Sprite.SetRect(aRect)
        Sprite.SetText(aLetter, aRect, Me)
        Sprite.SetTextColor(Color.Black)
        m_Letters.Add(Sprite)
    End Sub

    Public Function SetNextWord() As Boolean
        m_WordIndex = -1
        'reset all
        For i As Integer = 0 To m_Images.Count - 1
            ' Finished words show in green and pending words in black. The first pending word
            ' becomes m_WordIndex and turns dark orange.
            m_Images(i).SetTextColor(Color.Green)
            If m_Images(i).m_Text.Contains("_") Then
                m_Images(i).SetTextColor(Color.Black)
                If m_WordIndex = -1 Then
                    m_WordIndex = i
                End If
            End If
            If m_WordIndex = i Then
                m_Images(i).SetTextColor(Color.DarkOrange)
            End If
        Next

        ' False tells AnimTimer_Tick that the round is over.
        Return Not (m_WordIndex = -1)
    End Function

    Private Sub ToogleInterface(ByVal isVisible As Boolean)

        ToogleCommonInterface(isVisible)

        ' The main frame and save button stay hidden for both calls.
        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False

        For Each Sprite As SpriteClass In m_Letters
            Sprite.m_bVisible = isVisible
        Next

        ' Hiding stores the background colour in ForeColor and uses white for printing. Showing
        ' again restores it from ForeColor, so a call with False must come before the call with
        ' True.
        If isVisible Then
            BackColor = ForeColor
        Else
            ForeColor = BackColor
            BackColor = Color.White
        End If

        Refresh()
    End Sub

    Private Sub OneLetterMissing_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Over an image, the handler returns early and the letter highlights are not updated.
        For Each Sprite As SpriteClass In m_Images
            If Sprite.IsUnder(e.X, e.Y, False) Then
                Cursor = Cursors.Hand
                Return
            End If
        Next

        For Each LetterSpr As SpriteClass In m_Letters
            If LetterSpr.IsTextUnder(e.X, e.Y, False) Then
                LetterSpr.SetTextColor(Color.Green)
                Cursor = Cursors.Hand
            Else
                LetterSpr.SetTextColor(Color.Black)
            End If

            ' Only each letter's text area is redrawn, not the whole form.
            Invalidate(Rectangle.Ceiling(LetterSpr.m_TextRect))
        Next
    End Sub

    Private Sub OneLetterMissing_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick

        ' The print button is checked first, and after it is handled no other click handling runs.
        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)

            PrintForm()

            ToogleInterface(True)
            Return
        End If

        For Each Sprite As SpriteClass In m_Images
            If Sprite.IsUnder(e.X, e.Y, False) Then
                Sprite.PlaySpeech()
                Exit For
            End If
        Next

        For Each LetterSpr As SpriteClass In m_Letters
            If LetterSpr.IsTextUnder(e.X, e.Y, False) Then
                'letter clicked, is it the correct one ?
                If m_WordIndex < 0 Then
                    Return
                End If

                Dim MySprite As SpriteClass = m_Images(m_WordIndex)

                If LetterSpr.m_Text = MySprite.m_Sound(MySprite.m_ID) Then
                    ' Tag 0 with a 1 ms interval makes the first animation step run almost at
                    ' once.
                    AnimTimer.Tag = 0
                    AnimTimer.Interval = 1
                    AnimTimer.Start()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If

                Exit For
            End If
        Next
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Each step sets the next Tag and an interval long enough for the sound it plays, so the
        ' steps do not overlap.
        Dim Sprite As SpriteClass = m_Images(m_WordIndex)
        Select Case AnimTimer.Tag
            Case 0 'speak good and change sprite to sound
                ' The letter's sound file is named from the word data at the same index and at the
                ' blanked position m_ID.
                m_CorrectSnd.OpenMedia(g_SpeechLetterPath + m_Words(m_WordIndex).letterSound(Sprite.m_ID) + ".wav")
                AnimTimer.Interval = CInt(m_CorrectSnd.Length + 500)
                AnimTimer.Tag = 1
                m_CorrectSnd.PlayMedia(False, False)
                ' Showing the full word removes the underscore, so SetNextWord now counts this
                ' word as finished.
                Sprite.SetText(Sprite.m_Sound, False)

            Case 1 'speak word
                AnimTimer.Interval = CInt(Sprite.SpeechLen + 100)
                AnimTimer.Tag = 2
                Sprite.PlaySpeech()

            Case 2 '=> go for next word 
                ' The timer is stopped before moving on, so it only runs again after the next
                ' correct click.
                AnimTimer.Stop()

                If SetNextWord() = False Then
                    NewGameTimer.Start()
                End If
        End Select

        Refresh()
    End Sub

#Region " Custom Painting "

    Private Sub OneLetterMissing_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        For Each MySprite As SpriteClass In m_Images
            MySprite.Draw(e.Graphics, False)
            MySprite.DrawString(e.Graphics, False)
        Next

        For Each LetterSpr As SpriteClass In m_Letters
            If LetterSpr.m_bVisible Then
                ' One bubble sprite is reused by centring it on each letter in turn before
                ' drawing.
                m_LetterBubble.CenterRect(LetterSpr.m_Rect)
                m_LetterBubble.Draw(e.Graphics, False)
                LetterSpr.DrawString(e.Graphics, False)
            End If
        Next

        ' The frame and common buttons are drawn last, so they appear on top of the game graphics.
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
    End Sub

#End Region

End Class
