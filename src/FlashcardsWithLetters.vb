''' <summary>
''' Runs a memory game with letter flashcards. Each round deals 2, 4 or 6 distinct random letters
''' into a grid and reveals and speaks each one in turn. It then hides them and asks the player to
''' click the card of a randomly chosen letter. All pacing runs through one timer whose Tag holds
''' the current step (6 reveal, 2 choose target, 4 and 5 prompt, 1 and 0 after a right or wrong
''' click), and each tick sets the next Tag and Interval before restarting it. Clicks are ignored
''' while either timer runs, and m_CardIndex first walks the cards during the reveal, then holds the
''' target card's m_ID.
''' </summary>
Public Class FlashcardsWithLetters
    Inherits earlyyearsmix.GameBaseForm

    Private m_Cards As New List(Of SpriteClass)
    Private m_CardOpen As New SpriteClass
    Private m_CardClosed As New SpriteClass
    ''' <summary>
    ''' Index of the card being revealed during step 6, afterwards the m_ID of the card the player
    ''' must find; -1 means no card yet.
    ''' </summary>
    Private m_CardIndex As Integer = -1
    Private m_ShowLetterTimer As New Timer
    Private m_BgColor As Color = Color.BlueViolet
    Private m_ShowSnd As New MMedia
    Private m_ClickOnSpeech As New MMedia
    Private m_NumCards As Integer = 6
    Private m_bSoundingLetters As Boolean = True

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_GameBaseName = "letters"
        m_GameName = "flashcardswithletters"
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub FlashcardsWithLetters_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SetLetterPath(g_Profile.m_Capital(GetMixID) <> 0)
        AddHandler m_ShowLetterTimer.Tick, AddressOf ShowLetterTimer_Tick
        ' Tag -1 marks the first round only, so NewGame waits for the help speech before the first
        ' reveal.
        m_ShowLetterTimer.Tag = -1

        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()

    End Sub

    Private Sub LoadGfx()

        m_Background.Load(AppPath() & "gfx\flashcardswithletters\background.png", g_WPerc, g_HPerc, Me)
        m_CardOpen.Load(AppPath() & "gfx\flashcardswithletters\cardopen.png", g_WPerc, g_HPerc, Me)
        m_CardClosed.Load(AppPath() & "gfx\flashcardswithletters\cardclosed.png", g_WPerc, g_HPerc, Me)

        LoadMascotAnim("speecha")

    End Sub

    Private Sub LoadSfx()

        m_ShowSnd.OpenMedia(AppPath() & "sfx\flashcardswithletters\show.wav")
        m_ClickOnSpeech.OpenMedia(g_SpeechPath & "help\flashcardswithletters2.wav")

    End Sub

    Private Sub FlashcardsWithLetters_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Timers are stopped first so no tick runs against the sprites and media released below.
        StopTimers()

        RemoveHandler m_ShowLetterTimer.Tick, AddressOf ShowLetterTimer_Tick
        CleanUpSpriteList(m_Cards)
        m_CardOpen.CleanUp()
        m_CardClosed.CleanUp()
        m_ShowSnd.CloseMedia()
        m_ClickOnSpeech.CloseMedia()

    End Sub

    Private Sub StopTimers()

        NewGameTimer.Stop()
        m_ShowLetterTimer.Stop()

    End Sub

    Private Sub SetupForm()

        Me.SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0, g_Profile.m_NextBtn(GetMixID) <> 0, False, False)
        ToogleCommonExtras(False, g_Profile.m_Mascot(GetMixID) <> 0)
        m_Background.SetRect(Me.ClientRectangle)

    End Sub

    Public Overrides Sub NewGame()

        StopTimers()
        CleanUpSpriteList(m_Cards)
        m_CardIndex = -1
        ' Levels 0, 1 and 2 give 2, 4 and 6 cards, level 3 picks one of those at random, and any
        ' other level keeps the default of 6.
        m_NumCards = 6

        Dim NumLst() As Integer = {2, 4, 6}
        If g_Profile.m_Level(GetMixID) = 0 Then m_NumCards = NumLst(0)
        If g_Profile.m_Level(GetMixID) = 1 Then m_NumCards = NumLst(1)
        If g_Profile.m_Level(GetMixID) = 2 Then m_NumCards = NumLst(2)
        If g_Profile.m_Level(GetMixID) = 3 Then m_NumCards = NumLst(m_Rnd.Next(0, 3))

        LoadCardsToPositions()
        LoadMascotAnim("speecha")

        m_ShowLetterTimer.Interval = 2000
        ' The first round waits for the help speech length plus one second; later rounds wait a
        ' fixed 2 seconds.
        If m_ShowLetterTimer.Tag = -1 Then m_ShowLetterTimer.Interval = m_HelpSpeech.m_Length + 1000

        ' Step 6 starts the reveal sequence on the first tick.
        m_ShowLetterTimer.Tag = 6

        m_ShowLetterTimer.Start()
        Me.Refresh()

    End Sub

    Private Sub LoadCardsToPositions()

        ' Gives three per row for 6 cards and two for 4, so there are two rows; 2 cards form a
        ' single row of two.
        Dim NumPerRow As Integer = m_NumCards / 2
        If m_NumCards = 2 Then NumPerRow = 2

        Dim SpW As Integer
        ' With a 1000-pixel-wide client and 6 cards, SpW is 550/3 ≈ 183, XMarg is 55 and the row
        ' width Wd is 3*183 + 2*55 = 659, which StartX centres.
        If m_NumCards = 2 Then SpW = (Me.ClientRectangle.Width * 0.3) / NumPerRow
        If m_NumCards = 4 Then SpW = (Me.ClientRectangle.Width * 0.4) / NumPerRow
        If m_NumCards = 6 Then SpW = (Me.ClientRectangle.Width * 0.55) / NumPerRow

        Dim XMarg As Integer = SpW * 0.3
        Dim Wd As Integer = (SpW * NumPerRow) + ((NumPerRow - 1) * XMarg)
        Dim StartX As Integer = (Me.ClientRectangle.Width * 0.5) - (Wd * 0.5)

        Dim SpH As Integer = Me.ClientRectangle.Height * 0.3
        Dim StartY As Integer = Me.ClientRectangle.Height * 0.15
        ' A single row is centred vertically; otherwise the first row starts at 15% of the height
        ' and the second starts 40% lower.
        If m_NumCards = 2 Then StartY = (Me.ClientRectangle.Height * 0.5) - (SpH * 0.5)

        Dim LetterList As New List(Of String)
        For Each sLetter As String In g_Alfabet
            LetterList.Add(sLetter)
        Next

        Dim NumInRow As Integer = 0
        For i As Integer = 1 To m_NumCards

            Dim r As New Rectangle(StartX, StartY, SpW, SpH)

            ' Letters are drawn without replacement, so no alphabet entry appears on two cards.
            Dim iR As Integer = m_Rnd.Next(0, LetterList.Count)
            Dim sLetter As String = LetterList.Item(iR)
            LetterList.RemoveAt(iR)

            Dim p As SpriteClass = LoadLetterImage(Me, sLetter, True, True)

            ' The letter is scaled to 90% of the card height and centred on it, while m_TextRect
            ' keeps the full card rectangle for drawing the card face or back.
            p.SetHeight(r.Height * 0.9, True)
            p.CenterRect(r)

            p.m_TextRect = r
            p.m_bActive = True
            p.m_bVisible = False
            ' m_ID equals the card's list index, which NextLetter stores in m_CardIndex and the
            ' click handler compares against.
            p.m_ID = i - 1

            m_Cards.Add(p)

            StartX += SpW + XMarg

            NumInRow += 1
            If NumInRow = NumPerRow Then
                NumInRow = 0
                StartY += Me.ClientRectangle.Height * 0.4
                StartX = (Me.ClientRectangle.Width * 0.5) - (Wd * 0.5)
            End If

        Next

        ' The hit test only reads the width of these shared rectangles; Paint draws them at each
        ' card's m_TextRect.
        m_CardOpen.SetRect(New Rectangle(StartX, StartY, SpW, SpH))
        m_CardClosed.SetRect(New Rectangle(StartX, StartY, SpW, SpH))

    End Sub

    Private Function SayLetter() As Integer

        ' An out-of-range index returns the default 0 without speaking, so callers' intervals
        ' shrink to their fixed extra time.
        If m_CardIndex < 0 Or m_CardIndex >= m_Cards.Count Then Exit Function
        SayLetter = m_Cards.Item(m_CardIndex).SpeechLen()

        m_Cards.Item(m_CardIndex).PlaySpeech()

    End Function

    Private Function NextLetter() As Boolean

        ' Starts at a random card and wraps around, so the first active card met becomes the
        ' target; returns False once every card has been matched.
        Dim StartId As Integer = m_Rnd.Next(0, m_Cards.Count)

        For i As Integer = 0 To m_Cards.Count - 1
            If m_Cards.Item(StartId).m_bActive = True Then
                m_CardIndex = StartId
                Return True
            End If
            StartId += 1
            If StartId >= m_Cards.Count Then StartId = 0
        Next

        Return False

    End Function

    Private Sub HideActiveLetters()

        For Each p As SpriteClass In m_Cards
            ' Matched cards are inactive and stay face up; only unmatched cards flip back.
            If p.m_bActive = True Then p.m_bVisible = False
        Next

    End Sub

    Private Sub FlashcardsWithLetters_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        ' Input is taken only while both timers are stopped, which happens after step 5 speaks the
        ' target or after step 0 hides a wrong card.
        If NewGameTimer.Enabled = True Or m_ShowLetterTimer.Enabled = True Then Exit Sub

        For Each p As SpriteClass In m_Cards
            Dim RecColl As Rectangle = Rectangle.Round(p.m_Rect)
            ' The letter's rectangle is widened to the card width but keeps the letter's height; a
            ' 63-wide letter on a 183-wide card grows by 60 on each side.
            RecColl.Inflate(CInt((m_CardClosed.m_Rect.Width - RecColl.Width) * 0.5), 0)
            If RecColl.Contains(e.X, e.Y) = True Then
                m_ShowSnd.PlayMedia(False, False)

                p.m_bVisible = True
                ' A correct card is deactivated so it stays face up and NextLetter skips it; a
                ' wrong card is hidden again in step 0.
                If p.m_bActive = True And p.m_ID = m_CardIndex Then
                    p.m_bActive = False
                    m_ShowLetterTimer.Tag = 1
                Else
                    m_ShowLetterTimer.Tag = 0
                End If
                ' A half-second pause lets the flipped card be seen before the tick acts on it.
                m_ShowLetterTimer.Interval = 500
                m_ShowLetterTimer.Start()
                Refresh()
                Exit Sub
            End If
        Next

    End Sub

    Private Sub FlashcardsWithLetters_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        For Each p As SpriteClass In m_Cards
            Dim RecColl As Rectangle = Rectangle.Round(p.m_Rect)
            RecColl.Inflate(CInt((m_CardClosed.m_Rect.Width - RecColl.Width) * 0.5), 0)
            If RecColl.Contains(e.X, e.Y) = True Then
                Cursor = Cursors.Hand
                Exit Sub
            End If
        Next


    End Sub

    Private Sub ShowLetterTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)

        m_ShowLetterTimer.Stop()

        Select Case m_ShowLetterTimer.Tag
            ' Step 0, after a wrong card: the timer is left stopped, so the player clicks again
            ' for the same target.
            Case 0
                m_WrongSnd.PlayMedia(False, False)
                HideActiveLetters()

            ' Step 1 speaks the matched letter, then moves to step 2 after the speech length plus
            ' one second.
            Case 1
                m_ShowLetterTimer.Tag = 2
                m_ShowLetterTimer.Interval = SayLetter() + 1000
                m_ShowLetterTimer.Start()

            Case 2
                ' Step 2 ends the round through NewGameTimer once all cards are matched; otherwise
                ' a target is set and the prompt follows.
                If NextLetter() = False Then


                    NewGameTimer.Tag = 1
                    NewGameTimer.Start()

                Else
                    HideActiveLetters()
                    m_ShowLetterTimer.Tag = 4
                    m_ShowLetterTimer.Interval = 1000
                    m_ShowLetterTimer.Start()
                End If

            Case 4
                ' Step 4 plays the prompt speech and runs the mascot across its length, with each
                ' frame lasting the interval divided by the frame count.
                m_ShowLetterTimer.Tag = 5
                m_ShowLetterTimer.Interval = m_ClickOnSpeech.Length + 50
                m_ShowLetterTimer.Start()
                m_ClickOnSpeech.PlayMedia(False, False)
                If m_Mascot.m_bVisible = True Then m_Mascot.StartAnim(CInt(m_ShowLetterTimer.Interval / m_Mascot.GetNumFrames), Me)

            Case 5
                ' Step 5 speaks the target letter and leaves the timer stopped to wait for a
                ' click.
                SayLetter()


            Case 6
                ' Step 6 turns up and speaks the next card, with 1.5 seconds extra after the last
                ' one, then hides all cards and hands over to step 2.
                m_CardIndex += 1
                If m_CardIndex < m_Cards.Count Then
                    m_Cards.Item(m_CardIndex).m_bVisible = True
                    m_ShowLetterTimer.Interval = SayLetter() + 1000
                    If m_CardIndex = m_Cards.Count - 1 Then m_ShowLetterTimer.Interval = m_ShowLetterTimer.Interval + 1500
                Else
                    ' This reset is overwritten when step 2 chooses the target through NextLetter.
                    m_CardIndex = 0
                    m_ShowLetterTimer.Tag = 2
                    HideActiveLetters()
                    m_ShowLetterTimer.Interval = 1000
                End If

                m_ShowLetterTimer.Start()
        End Select

        Me.Refresh()

    End Sub

    Private Sub FlashcardsWithLetters_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        m_Background.Draw(e.Graphics, False)


        ' Face-up cards draw the open card and then the letter on top; face-down cards show only
        ' the card back.
        For Each c As SpriteClass In m_Cards
            If c.m_bVisible = True Then
                m_CardOpen.DrawAt(e.Graphics, c.m_TextRect)
                c.Draw(e.Graphics, False)
            Else
                m_CardClosed.DrawAt(e.Graphics, c.m_TextRect)
            End If
        Next

        ' The frame and buttons are drawn last so they overlay the cards.
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

    End Sub

End Class
