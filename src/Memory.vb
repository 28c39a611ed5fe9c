''' <summary>
''' A memory card game form that runs in one of two variants chosen by m_GameType: matching picture
''' pairs, or matching a picture with its rhyme word. On load it sets names and the word list, loads
''' graphics and sounds, lays out the form and deals through NewGame, which builds the grid cells in
''' SetupCards and puts the two cards of each word into consecutive shuffled cells with the same
''' m_ID. Clicks turn up at most two cards, tracked by m_NumVisible and m_LastId. After the second
''' card, m_HideTimer fires and HideTimer_Tick removes the matched pair or turns every card face
''' down. When the last pair is gone, a mascot reward plays and NewGameTimer is started.
''' </summary>
Public Class Memory
    Inherits GameBaseForm

    ''' <summary>
    ''' Two frames are loaded only in the picture variant: MouseMove shows frame 1 while the pointer
    ''' is over the button and frame 0 otherwise.
    ''' </summary>
    Private m_SelectListBtn As New SpriteClass
    Private m_CardFront As New SpriteClass
    Private m_CardBack As New SpriteClass
    Private m_RewardMascot As New SpriteClass

    ''' <summary>
    ''' m_Cards holds two sprites per word and is indexed from 1, as a VB Collection is. m_CardPos
    ''' holds the RectangleF cells built by SetupCards.
    ''' </summary>
    Private m_Cards As New Collection
    Private m_CardPos As New Collection

    Private m_CardAreaRect As Rectangle
    Private m_FrameRect As Rectangle


    Private m_ImageIndex As Integer = -1
    Private m_NumVisible As Integer = 0 ' Visible cards
    Private m_LastId As Integer = 0 ' The id of an opened card
    Private m_RemovePair As Boolean = False ' Indicate if a pair should be removed

    ''' <summary>
    ''' Profile index for button and capital settings: GetMixID() in the picture variant, and 5 in
    ''' the word variant.
    ''' </summary>
    Private m_MixId As Integer
    Private m_SelList As String

    Private m_Pen As New Pen(Color.Black, 2)
    Private m_HideTimer As New Timer
    Private m_ShowSnd As New MMedia

    ''' <summary>
    ''' SetupCards overwrites this default. The value must be a multiple of 4, so the rows come out
    ''' whole and every cell gets one card of a pair.
    ''' </summary>
    Private m_NumCards As Integer = 8


    Public Sub New()
        InitializeComponent()

        m_GameBaseName = "puzzle"
        m_GameName = "memory"
    End Sub

    Private Sub Memory_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each click sets the interval to 2000 before starting the timer, so this 3000 is replaced
        ' before the timer is first started here.
        m_HideTimer.Interval = 3000
        AddHandler m_HideTimer.Tick, AddressOf HideTimer_Tick

        Dim LoadStdRandoms As Boolean = False

        If m_GameType = 0 Then
            m_GameBaseName = "puzzle"
            m_GameName = "memory"
            m_SelList = "memanimals"
            m_MixId = GetMixID()
        Else
            m_GameBaseName = "words"
            m_GameName = "wordmemory"
            m_SelList = "memrhyme"
            m_MixId = 5
        End If
        LoadLevelWordList(True) ' Load a word list

        CommonLangList.SetLetterPath((g_Profile.m_Capital(GetMixID())) <> 0)

        ' Graphics must load before SetupForm and NewGame, because SetupForm sizes the list button
        ' from its image and SetupCards fits m_CardFront.
        LoadGfx()
        LoadSfx()

        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        LoadMascotAnim("speecha")

        If m_GameType = 0 Then
            m_SelectListBtn.Load(AppPath() & "gfx\memory\selectlist0.png", g_WPerc, g_HPerc, Me)
            m_SelectListBtn.Load(AppPath() & "gfx\memory\selectlist1.png", g_WPerc, g_HPerc, Me)
        End If

        m_CardFront.Load(AppPath() & "gfx\memory\cards\front.png", g_WPerc, g_HPerc, Me)
        ' Next(0, 4) picks one of back0 to back3, once for each time the form loads.
        m_CardBack.Load(AppPath() & "gfx\memory\cards\back" & m_Rnd.Next(0, 4) & ".png", g_WPerc, g_HPerc, Me)
    End Sub

    Private Sub LoadSfx()
        LoadRndShowSnd()
    End Sub

    Private Sub Memory_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The timers are stopped first so that no Tick runs against sprites that are being cleaned
        ' up.
        StopTimers()

        m_SelectListBtn.CleanUp()
        m_CardFront.CleanUp()
        m_CardBack.CleanUp()

        CleanUpSpriteColl(m_Cards)

        m_Pen.Dispose()

        m_ShowSnd.CloseMedia()
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        m_HideTimer.Stop()
    End Sub

    Public Sub LoadRndBackground(ByRef aForm As Form, ByRef aBg As SpriteClass, ByVal aClientRect As Rectangle)
        ' Next(1, 14) gives 1 to 13. The loop re-rolls while the number equals the one kept in
        ' aBg.m_ID, so a new game never repeats the previous background.
        Dim Rnd As New Random(DateTime.Now.Millisecond)

        Dim aNum As Integer = Rnd.Next(1, 14)
        ' Same background can not be picked twice in a row
        While aNum = aBg.m_ID
            aNum = Rnd.Next(1, 14)
        End While

        aBg.CleanUp()
        aBg.m_ID = aNum

        ' Numbers below 10 get a leading zero, so 7 loads bg07.png and 12 loads bg12.png.
        If aNum < 10 Then
            aBg.Load(AppPath() & "gfx\memory\backgrounds\bg0" & aNum.ToString() & ".png", g_WPerc, g_HPerc, aForm)
        Else
            aBg.Load(AppPath() & "gfx\memory\backgrounds\bg" & aNum.ToString() & ".png", g_WPerc, g_HPerc, aForm)
        End If
        aBg.SetRect(aClientRect)
    End Sub

    Private Sub LoadRndShowSnd()
        ' The file is reopened each time it is called, so every flip can play a different one of
        ' 0.wav to 5.wav.
        m_ShowSnd.OpenMedia(AppPath() & "sfx\memory\show\" & m_Rnd.Next(0, 6) & ".wav")
    End Sub

    ''' <summary>
    ''' Returns the reward speech length, which HideTimer_Tick adds to 2000 to time the next game.
    ''' m_GameBaseName is set to "misc" only while the mascot animation loads and is then restored
    ''' for the variant.
    ''' </summary>
    Public Function ShowRndMascotReward() As Integer
        Dim MascotArr() As String = {"teddyballoon", "teddydrawing", "teddyhonk", "owlballoon", "owlhonk", _
        "pandaballoon", "pandadrawing", "pandahonk", "penguinballoon", "penguindrawing", "penguinhonk"}

        ' UBound is 10, so Next(0, 11) can pick any of the 11 names. Each name ends with exactly
        ' one of balloon, drawing or honk, so exactly one speech file below gets loaded.
        Dim Id As String = MascotArr(m_Rnd.Next(0, UBound(MascotArr) + 1))
        m_GameBaseName = "misc"

        m_Mascot.m_bVisible = True
        LoadMascotAnim(Id)

        If Id.EndsWith("balloon") Then
            m_Mascot.LoadSpeech(AppPath() & "sfx\mascots\balloon.wav")
        End If

        If Id.EndsWith("drawing") Then
            m_Mascot.LoadSpeech(AppPath() & "sfx\mascots\drawing.wav")
        End If

        If Id.EndsWith("honk") Then
            m_Mascot.LoadSpeech(AppPath() & "sfx\mascots\honk.wav")
        End If

        m_Mascot.SetHeight(Me.ClientRectangle.Height * 0.25, True)
        m_Mascot.CenterRect(Me.ClientRectangle)

        If m_GameType = 0 Then
            m_GameBaseName = "puzzle"
        Else
            m_GameBaseName = "words"
        End If

        Dim SoundLen As Integer = m_Mascot.SpeechLen()
        m_Mascot.PlaySpeech()
        m_Mascot.StartAnim(400, Me)
        Return SoundLen
    End Function

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(m_MixId), g_Profile.m_NextBtn(m_MixId), False, False)
        ToogleCommonExtras(False, True)

        m_Background.SetRect(ClientRectangle)

        ' SetupCommonInterface must run first, because it places m_StopBtn. The list button
        ' matches that button's height and sits 30 scaled pixels below it.
        m_SelectListBtn.SetHeight(m_StopBtn.m_Rect.Height, True)
        m_SelectListBtn.m_Rect.X = m_StopBtn.m_Rect.X
        m_SelectListBtn.m_Rect.Y = m_StopBtn.m_Rect.Bottom + (30 * g_HPerc)
    End Sub

    Public Overrides Sub NewGame()
        ' Stopping the timers keeps a pending hide or new-game tick from acting on the board being
        ' dealt.
        StopTimers()

        m_RemovePair = False
        m_Mascot.m_bVisible = False
        m_NumVisible = 0
        m_LastId = 0

        CleanUpSpriteColl(m_Cards)

        LoadRndBackground(Me, m_Background, ClientRectangle)
        SetupCards()

        ' Randomize the cards
        Dim RndCoords As New Collection

        ' Positions are copied before shuffling, so m_CardPos keeps its row order for the next
        ' deal.
        For Each Rect As RectangleF In m_CardPos
            RndCoords.Add(Rect)
        Next

        ShuffleCollection(RndCoords)

        ' i runs 1, 3, 5, ... and each pass fills cells i and i+1. With 12 cards that is i = 1 to
        ' 11, which takes six words, and each pair's id is its odd i. An id is therefore never 0,
        ' which lets m_LastId = 0 mean that no card is turned up.
        For i As Integer = 1 To m_CardPos.Count Step 2
            Dim CurWord As WordDataClass = m_WordList.NextWord()
            Dim SpriteA As New SpriteClass
            Dim SpriteB As New SpriteClass

            LoadCardImage(CurWord, SpriteA)
            LoadCardImage(CurWord, SpriteB)

            SpriteA.m_bVisible = False
            SpriteB.m_bVisible = False

            SpriteA.m_ID = i
            SpriteB.m_ID = i

            ' The card picture is 80% of the card width, so the front or back drawn behind it
            ' shows as a border.
            SpriteA.SetWidth(m_CardFront.m_Rect.Width * 0.8, True)
            SpriteB.SetWidth(m_CardFront.m_Rect.Width * 0.8, True)

            SpriteA.CenterRect(RndCoords(i))
            SpriteB.CenterRect(RndCoords(i + 1))

            SpriteA.SetText(SpriteA.m_Text, SpriteA.m_Rect, Me)
            SpriteB.SetText(SpriteB.m_Text, SpriteB.m_Rect, Me)
            ' Only card A is active. In the word variant, A shows its picture when clicked, while
            ' B shows only its text and speaks it.
            SpriteA.m_bActive = True
            SpriteB.m_bActive = False
            SpriteA.m_bTextVisible = False
            SpriteB.m_bTextVisible = False

            m_Cards.Add(SpriteA)
            m_Cards.Add(SpriteB)
        Next

        ' Every card takes the smallest font any card needs, so the text is one size across the
        ' board. For example, needs of 30, 24 and 28 give 24 for all.
        Dim FontSize As Integer = 200

        For Each CardSprite As SpriteClass In m_Cards
            If CardSprite.GetTextFontSize() < FontSize Then
                FontSize = CardSprite.GetTextFontSize()
            End If
        Next

        For Each CardSprite As SpriteClass In m_Cards
            CardSprite.SetTextFontSize(FontSize)
        Next

        Me.Refresh()
    End Sub

    Private Sub LoadCardImage(ByRef aWordData As WordDataClass, ByRef aSprite As SpriteClass)
        aSprite.Load(g_ImagePath & aWordData.imageStr, g_WPerc, g_HPerc, Me)
        aSprite.LoadSpeech(g_SpeechPath & aWordData.speech)
        aSprite.LoadSound(AppPath() & "sfx\images\" & aWordData.sfx)
        aSprite.SetText(aWordData.word, True)
    End Sub

    Private Sub RemovePairId(ByVal anId As Integer)
        ' Each call removes the first card with the id, so two calls remove both cards of the
        ' pair.
        RemoveCard(anId)
        RemoveCard(anId)
    End Sub

    Private Sub RemoveCard(ByVal anId As Integer)
        For Card As Integer = 1 To m_Cards.Count
            If m_Cards(Card).m_ID = anId Then
                m_Cards(Card).CleanUp()
                m_Cards.Remove(Card)
                ' Leaving right after Remove is required, because the Collection's indices and
                ' Count shift once an item is gone.
                Exit For
            End If
        Next
    End Sub

    Private Sub Memory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()

            Case Keys.PageDown
                NewGame()
        End Select
    End Sub

    Private Sub Memory_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' The list button takes the click before any card. A new list only applies on OK, and then
        ' the board is re-dealt, and Exit Sub keeps that same click from flipping a card.
        If m_SelectListBtn.IsUnder(e.X, e.Y, False) Then
            MemorySelectList.m_SelList = m_SelList

            If MemorySelectList.ShowDialog() = Windows.Forms.DialogResult.OK Then
                m_SelList = MemorySelectList.m_SelList
                m_WordList.LoadWordList(g_WordListPath & m_SelList & ".dat", (g_Profile.m_Capital(m_MixId)) <> 0)
                m_WordList.Shuffle()
                NewGame()
            End If
            Exit Sub
        End If

        ' Further clicks are ignored while two cards are up, until HideTimer_Tick resets
        ' m_NumVisible.
        If m_NumVisible >= 2 Then Exit Sub

        For Each Card As SpriteClass In m_Cards
            If Card.IsUnder(e.X, e.Y, True) Then
                ' Only face-down cards react, so clicking an already turned card can never count
                ' as its own match.
                If Card.m_bVisible = False And Card.m_bTextVisible = False Then
                    If m_GameType = 0 Then
                        Card.m_bVisible = True
                    End If
                    If m_GameType = 1 Then
                        If Card.m_bActive Then
                            Card.m_bVisible = True
                        Else
                            Card.m_bTextVisible = True
                        End If
                    End If
                    Me.Refresh()

                    ' The first card stores its id. The second sets m_RemovePair only if its id
                    ' matches, meaning it is the other card of the same word.
                    If m_LastId = 0 Then
                        m_LastId = Card.m_ID
                    Else
                        If m_LastId = Card.m_ID Then
                            m_RemovePair = True
                        End If
                    End If

                    ' A text card in the word variant always speaks. Otherwise a match plays the
                    ' card's own .wav if it has one, or the shared correct sound, and a miss plays
                    ' a random show sound.
                    If (m_GameType = 1 And Card.m_bActive = False) Then
                        Card.PlaySpeech()
                    Else
                        If m_RemovePair Then
                            If Card.m_Sound.EndsWith(".wav") Then
                                Card.PlaySound()
                            Else
                                m_CorrectSnd.PlayMedia(False, False)
                            End If
                        Else
                            LoadRndShowSnd()
                            m_ShowSnd.PlayMedia(False, False)
                        End If
                    End If

                    m_NumVisible += 1
                    m_HideTimer.Interval = 2000

                    ' The timer starts only on the second card, so one card stays up until a
                    ' partner is chosen.
                    If m_NumVisible > 1 Then
                        m_HideTimer.Start()
                    End If
                End If
                Card.Invalidate()
                Exit For
            End If
        Next
    End Sub

    Private Sub Memory_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each Card As SpriteClass In m_Cards
            If Card.IsUnder(e.X, e.Y, True) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        If m_SelectListBtn.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
            m_SelectListBtn.SetFrame(1, True)
        Else
            m_SelectListBtn.SetFrame(0, True)
        End If
    End Sub

    Private Sub HideTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Stopping at once makes the timer fire only once for each pair of flips.
        m_HideTimer.Stop()

        If m_RemovePair Then
            Me.Cursor = Cursors.Default
            m_RemovePair = False
            RemovePairId(m_LastId)
            Me.Refresh()
            If m_Cards.Count = 0 Then
                ' The next game waits for the reward speech plus two seconds. For example, a 1500
                ' ms speech gives 3500 ms.
                NewGameTimer.Interval = ShowRndMascotReward() + 2000
                NewGameTimer.Tag = 2
                NewGameTimer.Start()
            Else
                LoadRndShowSnd()
                m_ShowSnd.PlayMedia(False, False)
            End If
        End If

        ' Every remaining card is turned face down after each pair, whether or not it matched.
        For Each Card As SpriteClass In m_Cards
            Card.m_bVisible = False
            Card.m_bTextVisible = False
        Next

        m_HideTimer.Interval = 2000

        m_NumVisible = 0
        m_LastId = 0
        Me.Refresh()
    End Sub

    Private Sub Memory_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False)

        e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        For Each Card As SpriteClass In m_Cards
            ' A card shows its front if either its picture or its text is turned up, and its back
            ' otherwise. The one front and back sprite is re-centred on each card before drawing.
            If Card.m_bVisible = True Or Card.m_bTextVisible = True Then
                m_CardFront.CenterRect(Card.m_Rect)
                m_CardFront.Draw(e.Graphics, False)
            Else
                m_CardBack.CenterRect(Card.m_Rect)
                m_CardBack.Draw(e.Graphics, False)
            End If
            Card.Draw(e.Graphics, True)
            Card.DrawString(e.Graphics, True)
        Next

        ' The frame and buttons are drawn after the cards so that they lie on top of them.
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        m_SelectListBtn.Draw(e.Graphics, False)
    End Sub
    Private Sub SetupCards()
        ' An even number of cards from the level, as the sibling games choose their counts.
        Select Case g_Profile.m_Level(GetMixID())
            Case 0 : m_NumCards = 8
            Case 1 : m_NumCards = 12
            Case 2 : m_NumCards = 16
            Case Else
                ' Any other level picks 8, 12 or 16 cards at random.
                Dim aNumbers() As Integer = {8, 12, 16}
                m_NumCards = aNumbers(m_Rnd.Next(0, aNumbers.Length))
        End Select

        ' The cards fill the client between the side, top and low bands, four to a row.
        m_CardAreaRect = New Rectangle(m_ISideWidth, m_ITopHeight, ClientRectangle.Width - m_ISideWidth * 2, ClientRectangle.Height - m_ITopHeight - m_ILowHeight)
        Dim aCols As Integer = 4
        ' For example, 16 cards give 4 rows. An 800 by 600 area then gives 200 by 150 cells, a gap
        ' of 150 × 0.06 = 9, and a card face fitted to 191 by 141.
        Dim aRows As Integer = m_NumCards / aCols
        Dim aCellW As Single = m_CardAreaRect.Width / aCols
        Dim aCellH As Single = m_CardAreaRect.Height / aRows

        ' Front and back share one size, fitted to a cell less a small gap; Paint centres them on
        ' each card.
        Dim aGap As Single = Math.Min(aCellW, aCellH) * 0.06
        m_CardFront.FitToRect(New RectangleF(0, 0, aCellW - aGap, aCellH - aGap))
        m_CardBack.SetRect(m_CardFront.m_Rect)

        ' One RectangleF per cell, row by row; NewGame centres a card picture in each.
        m_CardPos.Clear()
        For aRow As Integer = 0 To aRows - 1
            For aCol As Integer = 0 To aCols - 1
                ' The cell in row 1, column 2 starts at X + 2 × aCellW and Y + aCellH.
                m_CardPos.Add(New RectangleF(m_CardAreaRect.X + aCol * aCellW, m_CardAreaRect.Y + aRow * aCellH, aCellW, aCellH))
            Next
        Next
    End Sub

End Class
