''' <summary>
''' A find-the-hidden-letter word game form: it shows a word picture beside empty letter slots and
''' hides letters behind items and a tree, and the player clicks the letter that fills the first
''' empty slot. Load wires the timers, loads the graphics, lays out the form and then calls NewGame.
''' NewGame picks a word and builds its slots, and NextLetter lays out the candidate letters for the
''' current slot. A click arms m_ShowLetterTimer, whose tick checks the answer and either moves to
''' the next letter or starts the reward. RewardTimer then hands over to NewGameTimer.
''' </summary>
Public Class HiddenLetter
    Inherits GameBaseForm

    Private m_TreeImage As New SpriteClass
    Private m_WordImage As New SpriteClass
    Private m_RewardAnim As New SpriteClass

    ''' <summary>
    ''' Candidate letters currently on screen, one per hiding spot in use. They are new sprites that
    ''' share images with their source letters, and NextLetter cleans them up and rebuilds them for
    ''' every slot.
    ''' </summary>
    Private m_SelectLetters As New Collection
    ''' <summary>
    ''' One sprite per letter of the current word. m_bVisible = False marks a slot that has not been
    ''' found yet, and IsLetterCorrect, NextLetter and SetSoundingLetters all rely on that flag.
    ''' </summary>
    Private m_WordLetters As New Collection
    ''' <summary>
    ''' Source sprites, one per entry of g_Alfabet. Paint never draws them; NextLetter only shuffles
    ''' them and copies them as distractors.
    ''' </summary>
    Private m_AllLetters As New List(Of SpriteClass)
    Private m_Items As New Collection
    ''' <summary>
    ''' Hiding-spot rectangles read through the 1-based Collection indexer. SetupDefaultPositions
    ''' appends the tree spot last, and shuffling later moves it anywhere.
    ''' </summary>
    Private m_ItemPos As New Collection
    Private m_ContactPos As New Collection

    ''' <summary>
    ''' Outline boxes for the word's letter slots, drawn in Paint under the word letters.
    ''' </summary>
    Private m_LetterRects As New Collection

    Private m_Word As New WordDataClass()
    Private m_WordPos As Rectangle
    Private m_TreePos As Rectangle

    Private m_ShowLetterID As Integer = 0

    Private m_ShowLetterTimer As New Timer()
    Private m_RewardTimer As New Timer()

    ''' <summary>
    ''' Number of candidate letters offered per slot. NewGame sets it from the profile level, and it
    ''' must not exceed the number of hiding spots.
    ''' </summary>
    Private m_NumToHide As Integer = 6

    Private m_bSoundingLetters As Boolean = True

    Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "hiddenletter"

    End Sub

    ''' <summary>
    ''' The calls run in this order because SetupForm sizes sprites that LoadGfx loads, and NewGame
    ''' places letters in spots that SetupForm computes.
    ''' </summary>
    Private Sub HiddenLetter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler m_ShowLetterTimer.Tick, AddressOf ShowLetterTimer_Tick
        AddHandler m_RewardTimer.Tick, AddressOf RewardTimer_Tick

        ' Tag 0 means the first game has not yet added the help-speech delay to AnimTimer. NewGame
        ' sets it to 1.
        AnimTimer.Tag = 0

        LoadLevelWordList(True)

        'Init language
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()) <> 0)


        LoadGfx()

        SetupForm()

        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() & "gfx\hiddenletter\background.png", g_WPerc, g_HPerc, Me)
        m_TreeImage.Load(AppPath() & "gfx\hiddenletter\tree.png", g_WPerc, g_HPerc, Me)

        'Load letters
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()) <> 0)

        Dim aSprite As SpriteClass
        ' Each alphabet letter gets its own sprite, and NextLetter later copies these as
        ' distractors.
        For Each aLetter As String In g_Alfabet
            aSprite = CommonLangList.LoadLetterImage(Me, aLetter, True, False)
            m_AllLetters.Add(aSprite)
        Next

        Dim i As Integer

        'Item imgs
        For i = 1 To 12
            Dim anItemSprite As New SpriteClass
            ' Numbers below 10 are zero-padded, so 3 loads item03.png and 11 loads item11.png.
            If i < 10 Then
                anItemSprite.Load(AppPath() & "\gfx\hiddenletter\item0" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            Else
                anItemSprite.Load(AppPath() & "\gfx\hiddenletter\item" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            End If
            m_Items.Add(anItemSprite)
        Next

        'Rabbit reward images
        For i = 1 To 9
            ' Load is called on the same sprite once per numbered file, from rabbit01 to rabbit09.
            ' StartAnim later plays that sprite.
            m_RewardAnim.Load(AppPath() & "\gfx\hiddenletter\rabbit0" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next
        m_RewardAnim.Load(AppPath() & "\gfx\hiddenletter\rabbit10.png", g_WPerc, g_HPerc, Me)


        LoadMascotAnim("speecha")

    End Sub

    ''' <summary>
    ''' Timers are stopped and unhooked before sprites are cleaned up, so a late tick cannot touch
    ''' disposed images.
    ''' </summary>
    Private Sub HiddenLetter_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        StopTimers()

        RemoveHandler m_ShowLetterTimer.Tick, AddressOf ShowLetterTimer_Tick
        RemoveHandler m_RewardTimer.Tick, AddressOf RewardTimer_Tick

        m_Background.CleanUp()
        m_TreeImage.CleanUp()
        m_WordImage.CleanUp()
        m_RewardAnim.CleanUp()

        CleanUpSpriteColl(m_SelectLetters)
        CleanUpSpriteColl(m_WordLetters)
        CleanUpSpriteList(m_AllLetters)
        CleanUpSpriteColl(m_Items)

    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        m_ShowLetterTimer.Stop()
        m_RewardTimer.Stop()
    End Sub

    Private Sub SetupForm()
        ''''''''''''''''''''''''''''''''''''''
        'Common
        ''''''''''''''''''''''''''''''''''''''
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, False)
        ToogleCommonExtras(False, g_Profile.m_Mascot(GetMixID()) <> 0)

        m_Background.SetRect(Me.ClientRectangle)

        ''''''''''''''''''''''''''''''''''''''
        'Tree
        ''''''''''''''''''''''''''''''''''''''
        Dim aFactor As Double = Me.ClientRectangle.Height / 1024
        ' Scales the tree to the form height against a 1024-pixel reference. For example, a
        ' 768-pixel-high client gives a factor of 0.75 and a tree at three quarters of its
        ' original height.
        m_TreeImage.SetHeight(CInt(m_TreeImage.m_OrigH * aFactor), True)
        m_TreeImage.SetPos(0, 0)

        ' Must run after the tree is sized and placed, because the tree's hiding spot is derived
        ' from m_TreeImage.m_Rect.
        SetupDefaultPositions()

        ''''''''''''''''''''''''''''''''''''''''''''''''''
        'Word
        ''''''''''''''''''''''''''''''''''''''''''''''''''
        m_WordPos.Width = Me.ClientRectangle.Width
        m_WordPos.Height = CInt(Me.ClientRectangle.Height * 0.15)
        m_WordPos.X = 0
        ' The word band spans the full width and 15% of the height, sitting 10 scaled pixels above
        ' the bottom. At a height of 900 with g_HPerc 1, the band is 135 high at Y 755.
        m_WordPos.Y = CInt(Me.ClientRectangle.Height - m_WordPos.Height - 10 * g_HPerc)

        ''''''''''''''''''''''''''''''''''''''
        'Reward animation
        ''''''''''''''''''''''''''''''''''''''
        m_RewardAnim.SetHeight(CInt(m_WordPos.Height * 1.5), True)
    End Sub

    Public Overrides Sub SetupMascot()
        ' The mascot is 22% of the form height, its top is at 75% of the height, and it sits 50
        ' scaled pixels in from the right edge.
        m_Mascot.SetHeight(CInt(Me.ClientRectangle.Height * 0.22), True)
        m_Mascot.m_Rect.Y = Me.ClientRectangle.Height * 0.75
        m_Mascot.m_Rect.X = Me.ClientRectangle.Width - m_Mascot.m_Rect.Width - 50 * g_WPerc
    End Sub

    Overrides Sub NewGame()
        StopTimers()


        m_RewardAnim.m_bVisible = False

        ' Levels 0, 1 and 2 give 3, 4 and 6 candidates. Level 3 picks one of those at random,
        ' because Next(0, 3) returns 0 to 2. Any other level keeps the default of 6.
        m_NumToHide = 6
        Dim aHideNumArr() As Integer = New Integer() {3, 4, 6}
        If g_Profile.m_Level(GetMixID()) = 0 Then
            m_NumToHide = aHideNumArr(0)
        End If
        If g_Profile.m_Level(GetMixID()) = 1 Then
            m_NumToHide = aHideNumArr(1)
        End If
        If g_Profile.m_Level(GetMixID()) = 2 Then
            m_NumToHide = aHideNumArr(2)
        End If
        If g_Profile.m_Level(GetMixID()) = 3 Then
            m_NumToHide = aHideNumArr(m_Rnd.Next(0, 3))
        End If

        ''''''''''''''''''''''''''''''''''''''''''''
        'Get new word
        ''''''''''''''''''''''''''''''''''''''''''''
        Dim aWord As WordDataClass = m_WordList.NextWord
        ' Fills m_WordImage and one sprite per letter in m_WordLetters, which the rest of the game
        ' iterates.
        CommonLangList.LoadWordAndLetterImage(Me, aWord, m_WordImage, m_WordLetters)
        m_WordImage.PlaceInRect(m_WordPos, 0, True)

        ''''''''''''''''''''''''''''''''''''''''
        'Setup letters
        ''''''''''''''''''''''''''''''''''''''''
        m_LetterRects.Clear()

        Dim aLetterWidth As Single
        ' Each slot is one twelfth of 75% of the width left over beside the picture. With a
        ' 1600-wide client and a 400-wide picture, that is 1200 × 0.75 / 12 = 75.
        aLetterWidth = CSng(((Me.ClientRectangle.Width - m_WordImage.m_Rect.Width) * 0.75) / 12)

        Dim aFullWordWidth As Single
        aFullWordWidth = aLetterWidth * m_WordImage.m_Text.Length

        Dim aXPos As Integer
        aXPos = CInt(Me.ClientRectangle.Width / 2 - aFullWordWidth / 2)
        ' The letter row is centred on the form and the picture is placed so that it ends where
        ' the first slot begins. With four 75-wide slots, the row starts at 800 − 150 = 650 and
        ' the picture starts at 250.
        m_WordImage.m_Rect.X = aXPos - m_WordImage.m_Rect.Width

        For Each aSprite As SpriteClass In m_WordLetters
            Dim aRect As New System.Drawing.Rectangle(aXPos, CInt(m_WordImage.m_Rect.Y), CInt(aLetterWidth), CInt(m_WordImage.m_Rect.Height))
            aSprite.PlaceInRect(aRect, 0, True)
            ' Slots start hidden, which marks them unfound. They also start inactive, and their
            ' light-gray text is only drawn as a hint at level 0.
            aSprite.m_bVisible = False
            aSprite.m_bActive = False
            aSprite.SetText(aSprite.m_Text, True)
            aSprite.SetTextColor(Color.LightGray)
            aSprite.SetTextFontSize(100 * g_HPerc)
            aXPos += aLetterWidth
            m_LetterRects.Add(aRect)
        Next

        CommonLangList.SetLetterSpeech(aWord, m_WordLetters, m_bSoundingLetters)

        SetRndItemPos()

        NextLetter()

        'Help
        AnimTimer.Interval = 1000
        ' The help speech length is added to the delay only on the first game after Load, because
        ' Tag stays at 1 afterwards.
        If AnimTimer.Tag = 0 Then
            AnimTimer.Interval += CInt(m_HelpSpeech.Length)
            AnimTimer.Tag = 1
        End If
        AnimTimer.Start()

        Refresh()
    End Sub

    ''' <summary>
    ''' Every hiding spot except the tree spot gets a visible item. Items left over are hidden and
    ''' moved just past the right edge.
    ''' </summary>
    Private Sub SetRndItemPos()
        'Items
        ShuffleCollection(m_Items)
        ShuffleCollection(m_ItemPos)
        For Each aSprite As SpriteClass In m_Items
            aSprite.m_bVisible = False
            aSprite.m_Rect.X = Me.ClientRectangle.Width + 1
        Next
        For i As Integer = 1 To m_ItemPos.Count
            ' The twelve items outnumber the ten spots, so the loop is bounded by both counts and
            ' the extra items stay hidden.
            If i > m_Items.Count Then
                Exit For
            End If
            ' The tree spot gets no item because the trunk itself covers a letter placed there.
            If Not m_ItemPos.Item(i).Equals(m_TreePos) Then
                m_Items.Item(i).PlaceInRect(m_ItemPos.Item(i))
                m_Items.Item(i).m_bVisible = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lays out the candidates for the first unfound slot. It returns False when no slot is still
    ''' hidden, which the caller treats as the word being complete.
    ''' </summary>
    Private Function NextLetter() As Boolean
        ShuffleList(m_AllLetters)
        For Each aSprite As SpriteClass In m_AllLetters
            aSprite.m_bVisible = False
            aSprite.m_Rect.X = Me.ClientRectangle.Width + 1
        Next

        Dim aTime As DateTime = DateTime.Now
        Dim aRnd As New Random(aTime.Millisecond)

        Dim i As Integer
        Dim aLTBAsprite As SpriteClass = Nothing
        ' Random position from 1 to m_NumToHide at which the correct letter is placed; the other
        ' positions get distractors.
        Dim aLToBAIndex As Integer = aRnd.Next(1, m_NumToHide + 1)

        ' The target is always the first hidden slot, so slots are filled left to right.
        For Each aSprite As SpriteClass In m_WordLetters
            If aSprite.m_bVisible = False Then
                aLTBAsprite = aSprite
                Exit For
            End If
        Next

        If aLTBAsprite Is Nothing Then
            'End
            Return False
        End If

        '1st: Set position
        CleanUpSpriteColl(m_SelectLetters)
        Dim aRect As Rectangle
        For i = 1 To m_NumToHide
            ' The loop starts at index 1 and stops before Count, so List entry 0 is never used as
            ' a distractor.
            If i >= m_AllLetters.Count Then
                Exit For
            End If

            Dim aSprite As SpriteClass
            If i = aLToBAIndex Then
                aSprite = aLTBAsprite
            Else
                aSprite = m_AllLetters.Item(i)
            End If

            Dim aExNewSprite As New SpriteClass
            ' Spot i is the same shuffled m_ItemPos entry that SetRndItemPos covered with item i,
            ' so each letter sits behind an item or the tree.
            aRect = CType(m_ItemPos.Item(i), Rectangle)
            aExNewSprite.SetExternalImages(aSprite, True)
            aExNewSprite.m_Speech = aSprite.m_Speech
            aExNewSprite.m_Text = aSprite.m_Text
            aExNewSprite.PlaceInRect(aRect, 0, True)
            aExNewSprite.m_bVisible = True
            ' The letter is moved so that 10% of its width sticks out past the right or left edge
            ' of its spot, with even odds. For a spot at X 560, width 190, and a letter 100 wide,
            ' it spans 660 to 760, or 550 to 650.
            aExNewSprite.m_Rect.X = aRect.Right - aExNewSprite.m_Rect.Width * 0.9
            If aRnd.Next(1, 3) = 1 Then
                aExNewSprite.m_Rect.X = aRect.X - aExNewSprite.m_Rect.Width * 0.1
            End If
            aExNewSprite.m_Rect.Y = aRect.Y
            m_SelectLetters.Add(aExNewSprite)
        Next

        SetSoundingLetters(m_WordLetters, m_SelectLetters)

        Return True
    End Function

    ''' <summary>
    ''' Gives each candidate its own letter sound when sounding letters are on. A candidate that
    ''' matches a hidden slot then takes that slot's speech instead, so the second loop overrides
    ''' the first.
    ''' </summary>
    Private Sub SetSoundingLetters(ByRef aWordLetterColl As Collection, ByRef aLetterColl As Collection)
        If m_bSoundingLetters Then
            'Set letter sounds
            For Each aSprite As SpriteClass In aLetterColl
                aSprite.LoadSpeech(g_SpeechLetterPath & aSprite.m_Text & "1.wav")
            Next
        End If

        'Select letters from word speech
        For Each aLetterSprite As SpriteClass In aLetterColl
            For Each aWordSprite As SpriteClass In aWordLetterColl
                If aWordSprite.m_bVisible = False Then
                    If UCase(aLetterSprite.m_Text) = UCase(aWordSprite.m_Text) Then
                        aLetterSprite.LoadSpeech(aWordSprite.m_Speech)
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reveals the first hidden slot whose text matches, ignoring case. It accepts any still-hidden
    ''' letter of the word, not only the target: in "ball" with 'b' pending, an 'l' reveals the
    ''' first 'l' and returns True.
    ''' </summary>
    Private Function IsLetterCorrect(ByVal aLetter As String) As Boolean
        For Each aSprite As SpriteClass In m_WordLetters
            If aSprite.m_bVisible = False Then
                If UCase(aSprite.m_Text) = UCase(aLetter) Then
                    aSprite.m_bVisible = True
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The rabbit either stands at the bottom left at 4% of the width, or leans in at 45 or 315
    ''' degrees from the left or right edge with a quarter of its width off screen. With a width of
    ''' 1600 and a rabbit 200 wide, the right case starts at 1450.
    ''' </summary>
    Private Sub SetRndRewardPos()
        Dim aXPos As Single = CSng(Me.ClientRectangle.Width * 0.04)
        Select Case m_Rnd.Next(1, 4)
            Case 1
                m_RewardAnim.SetPos(CInt(aXPos), CInt(Me.ClientRectangle.Height - m_RewardAnim.m_Rect.Height))
            Case 2
                m_RewardAnim.SetPos(CInt(-m_RewardAnim.m_Rect.Width / 4), CInt(Me.ClientRectangle.Height / 4))
                m_RewardAnim.SetAngle(45, Me, 0, 0)
            Case 3
                m_RewardAnim.SetPos(CInt(Me.ClientRectangle.Width - m_RewardAnim.m_Rect.Width * 3 / 4), CInt(Me.ClientRectangle.Height / 4))
                m_RewardAnim.SetAngle(315, Me, 0, 0)
        End Select
        m_RewardAnim.m_bVisible = True

    End Sub

    Private Sub HiddenLetter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Clicks are ignored while the reward plays, so the word cannot change under it.
        If m_RewardTimer.Enabled = True Then
            Exit Sub
        End If

        If m_WordImage.IsUnder(e.X, e.Y, False) Then
            m_WordImage.PlaySpeech()
        End If


        For Each aSprite As SpriteClass In m_WordLetters
            If aSprite.IsUnder(e.X, e.Y, True) Then
                aSprite.PlaySpeech()
                Exit Sub
            End If
        Next
        ' Marking the letter active makes Paint draw it above the items. The answer is checked
        ' only after its speech plus 500 ms, in ShowLetterTimer_Tick.
        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.IsUnder(e.X, e.Y, False) Then
                aSprite.m_bActive = True
                Refresh()
                m_ShowLetterTimer.Interval = CInt(aSprite.SpeechLen + 500)
                aSprite.PlaySpeech()
                m_ShowLetterTimer.Start()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows a hand over anything clickable and repaints.
    ''' </summary>
    Private Sub HiddenLetter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.IsUnder(e.X, e.Y, False) Then
                Cursor = Cursors.Hand
                Exit For
            End If
        Next
        For Each aSprite As SpriteClass In m_WordLetters
            If aSprite.IsUnder(e.X, e.Y, True) Then
                Cursor = Cursors.Hand
                Exit For
            End If
        Next
        If m_WordImage.IsUnder(e.X, e.Y, False) Then
            Cursor = Cursors.Hand
        End If

        Refresh()
    End Sub

    ''' <summary>
    ''' Paint uses a fixed layering order. Letters in the tree spot (the same Y) are drawn behind
    ''' the tree, other letters behind the items, and active letters above the items. The slots,
    ''' word, reward and buttons are drawn last.
    ''' </summary>
    Private Sub HiddenLetter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False)
        DrawCommonMainFrame(e.Graphics)
        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.m_Rect.Y = m_TreePos.Y Then
                aSprite.Draw(e.Graphics, False)
            End If
        Next
        m_TreeImage.Draw(e.Graphics, False)

        'Spawn selected letter
        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.m_Rect.Y <> m_TreePos.Y Then
                aSprite.Draw(e.Graphics, False)
            End If
        Next

        For Each aSprite As SpriteClass In m_Items
            aSprite.Draw(e.Graphics, False)
        Next

        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.m_bActive = True Then
                aSprite.Draw(e.Graphics, False)
            End If
        Next

        Dim aRect As Rectangle
        For Each aObj In m_LetterRects
            aRect = CType(aObj, Rectangle)
            e.Graphics.FillRectangle(Brushes.Azure, aRect)
            e.Graphics.DrawRectangle(Pens.Black, aRect)
        Next
        
        m_WordImage.Draw(e.Graphics, True)
        For Each aSprite As SpriteClass In m_WordLetters
            aSprite.Draw(e.Graphics, True)
            ' At level 0 only, unfound slots also show their text as a hint.
            If aSprite.m_bVisible = False And g_Profile.m_Level(GetMixID()) = 0 Then aSprite.DrawString(e.Graphics, True) 'DISPLAY TEXT
        Next

        m_RewardAnim.Draw(e.Graphics, False)
        DrawCommonButtons(e.Graphics)
    End Sub

    ''' <summary>
    ''' One-shot timer: it reads the word aloud once after the delay set in NewGame.
    ''' </summary>
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        AnimTimer.Stop()
        m_WordImage.PlaySpeech()
    End Sub

    ''' <summary>
    ''' Resolves the clicked candidate: a right answer reveals the slot and lays out the next letter
    ''' or, if none is left, speaks the word and starts the reward. A wrong answer plays the wrong
    ''' sound. Every candidate is reset to inactive.
    ''' </summary>
    Private Sub ShowLetterTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        m_ShowLetterTimer.Stop()

        'Get letter clicked on
        For Each aSprite As SpriteClass In m_SelectLetters
            If aSprite.m_bActive = True Then
                If IsLetterCorrect(aSprite.m_Text) = True Then
                    aSprite.m_bVisible = True
                    Refresh()
                    If NextLetter() = False Then
                        ' The reward waits until the word's speech ends, plus 1.5 s.
                        m_RewardTimer.Interval = CInt(m_WordImage.SpeechLen + 1500)
                        m_WordImage.PlaySpeech()

                        m_RewardTimer.Tag = 0
                        m_RewardTimer.Start()

                        Exit For
                    End If
                    m_CorrectSnd.PlayMedia(False, False)
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
            End If
            aSprite.m_bActive = False
        Next
        Refresh()
    End Sub


    ''' <summary>
    ''' On the first tick (Tag 0), it places the rabbit at random, starts its animation and plays
    ''' one of four rabbit sounds. Every tick then stops the timer and starts NewGameTimer, and
    ''' NewGame hides the rabbit again.
    ''' </summary>
    Private Sub RewardTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_RewardTimer.Tag = 0 Then
            
            SetRndRewardPos()
            m_RewardAnim.StartAnim(250, Me)

            m_RewardAnim.LoadSound(AppPath() & "sfx\hiddenletter\rabbit" & m_Rnd.Next(0, 4) & ".wav")
            m_RewardAnim.PlaySound()

            m_RewardTimer.Interval = 4000
            m_RewardTimer.Tag = 1
        End If

        m_RewardTimer.Stop()

        NewGameTimer.Start()
    End Sub
    ''' <summary>
    ''' Builds the hiding spots, scaled by g_WPerc and g_HPerc, with the tree spot last. It must run
    ''' after the tree is sized, and before NewGame indexes m_ItemPos.
    ''' </summary>
    Private Sub SetupDefaultPositions()
        ' Hiding spots on a 1600x900 layout, scaled to the form: clear of Stop/Next, the mascot
        ' and the word band at the bottom.
        Dim aSpots(,) As Integer = {{560, 130}, {830, 110}, {1100, 140}, {640, 350}, {920, 330}, {1200, 360}, {560, 560}, {860, 570}, {1140, 545}}

        m_ItemPos.Clear()
        For i As Integer = 0 To aSpots.GetUpperBound(0)
            m_ItemPos.Add(New Rectangle(CInt(aSpots(i, 0) * g_WPerc), CInt(aSpots(i, 1) * g_HPerc), CInt(190 * g_WPerc), CInt(160 * g_HPerc)))
        Next

        ' The tree's own spot is on its trunk; Paint tells it from the others by its Y.
        Dim aTree As RectangleF = m_TreeImage.m_Rect
        ' The tree spot is the middle 30% of the tree's width, starting halfway down and 18% tall.
        ' A 600×900 tree at the origin gives a spot at (210, 450), 180 by 162.
        m_TreePos = New Rectangle(CInt(aTree.X + aTree.Width * 0.35), CInt(aTree.Y + aTree.Height * 0.5), CInt(aTree.Width * 0.3), CInt(aTree.Height * 0.18))
        m_ItemPos.Add(m_TreePos)
    End Sub

End Class
