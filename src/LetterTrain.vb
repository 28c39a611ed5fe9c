''' <summary>
''' Runs a spelling round in which a train drives in from the left toward an obstacle while the
''' player clicks letters in a ten-slot table to spell the word shown beside a picture. NewGame
''' picks the next word and builds the table from the word's letters plus random ones. AnimTimer
''' then speaks the word, starts the train timers and reveals the table. Each correct click in
''' spelling order uncovers a letter and pushes the obstacle right; finishing the word halts the
''' train, and DoneTimer steps through speech, wagons made of unused table letters and an
''' accelerating exit. If the train reaches the obstacle first, TrainMoveTimer swaps in the wreck
''' sprite and WreckTimer starts NewGameTimer, while StopTimers runs before each new round and on
''' disposal and rewinds the DoneTimer sequence.
''' </summary>
Public Class LetterTrain
    Inherits GameBaseForm

    Private m_BgImage As SpriteClass = New SpriteClass
    Private m_Image As SpriteClass = New SpriteClass
    ''' <summary>
    ''' Holds four animation frames loaded in LoadGfx, which TrainFrameTimer cycles; m_XMov is set
    ''' to the level speed and read back by the exit and collision checks.
    ''' </summary>
    Private m_Train As SpriteClass = New SpriteClass
    Private m_TrainWreck As SpriteClass = New SpriteClass
    Private m_NoneLetter As SpriteClass = New SpriteClass
    Private m_Obstacle As SpriteClass = New SpriteClass
    Private m_TrainSnd As MMedia = New MMedia
    Private m_TrainCollisionSnd As MMedia = New MMedia
    Private m_TrainWhistleSnd As MMedia = New MMedia
    Private m_LetterGfxPath As String
    Private m_LetterSfxPath As String
    Private m_LetterSpeechPath As String
    ''' <summary>
    ''' Sprites of the current word's letters in spelling order, 1-based, so m_LetterIndex picks the
    ''' next one the player must find.
    ''' </summary>
    Private m_Letters As Collection = New Collection
    ''' <summary>
    ''' Table sprites, where item i is placed in slot i of m_AllLettersPos; these same sprites later
    ''' become the wagons.
    ''' </summary>
    Private m_AllLetters As Collection = New Collection
    Private m_AllLettersPos As Collection = New Collection
    ''' <summary>
    ''' Only references to sprites already in m_AllLetters, so they are freed through that
    ''' collection, not through this one.
    ''' </summary>
    Private m_WagonLetters As Collection = New Collection
    Private m_ImagePosRect As Rectangle = New Rectangle
    ''' <summary>
    ''' Full-width band at the train's height, built in SetupForm; each move tick repaints only this
    ''' band instead of the whole form.
    ''' </summary>
    Private m_TrainRegion As Region
    Private m_IsPainting As Boolean = False
    ''' <summary>
    ''' Reaches m_Letters.Count + 1 once the word is complete, which is how the click handler knows
    ''' to ignore further clicks.
    ''' </summary>
    Private m_LetterIndex As Integer = 1
    Private m_TrainSpeed As Integer = 50
    ''' <summary>
    ''' Step number of the completion sequence in DoneTimer_Tick, reset to 1 by StopTimers.
    ''' </summary>
    Private m_DoneEvent As Integer = 1
    Private m_NumWagons As Integer = 5
    ''' <summary>
    ''' Percentages of the train width at which the centres of wagons 1 to 5 sit; m_NumWagons
    ''' matches its five entries.
    ''' </summary>
    Private m_WagonMX() As Single = {7.9F, 24.7F, 39.8F, 55.7F, 71.3F}
    Private m_TrainMoveTimer As Timer = New Timer
    Private m_TrainFrameTimer As Timer = New Timer
    Private m_WreckTimer As Timer = New Timer
    Private m_DoneTimer As Timer = New Timer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "lettertrain"
    End Sub

    Private Sub LetterTrain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler m_TrainMoveTimer.Tick, AddressOf TrainMoveTimer_Tick
        AddHandler m_TrainFrameTimer.Tick, AddressOf TrainFrameTimer_Tick
        AddHandler m_WreckTimer.Tick, AddressOf WreckTimer_Tick
        AddHandler m_DoneTimer.Tick, AddressOf DoneTimer_Tick
        ' Tag 0 marks the first round, so NewGame adds extra intro delay once before setting Tag
        ' to 1.
        AnimTimer.Tag = 0
        ' The word list is loaded before NewGame pulls m_WordList.NextWord, and SetupForm runs
        ' before NewGame because NewGame relies on m_AllLettersPos and m_ImagePosRect.
        LoadLevelWordList(True)
        SetLetterPath(g_Profile.m_Capital(GetMixID))
        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_BgImage.Load(AppPath() & "\gfx\lettertrain\background.png", g_WPerc, g_HPerc, Me)
        For i As Integer = 1 To 4 'train imgs
            m_Train.Load(AppPath() & "\gfx\lettertrain\train" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next
        ' Frame 0 of the wreck is shown on collision, and frame 1 is set by WreckTimer_Tick.
        m_TrainWreck.Load(AppPath() & "\gfx\lettertrain\wreck1.png", g_WPerc, g_HPerc, Me)
        m_TrainWreck.Load(AppPath() & "\gfx\lettertrain\wreck2.png", g_WPerc, g_HPerc, Me)
        m_NoneLetter.Load(AppPath() & "\gfx\letters\none.png", g_WPerc, g_HPerc, Me)
        m_Obstacle.Load(AppPath() & "\gfx\lettertrain\obstacle.png", g_WPerc, g_HPerc, Me)
        LoadMascotAnim("speecha")
    End Sub

    Private Sub LoadSfx()
        m_LetterSpeechPath = g_SpeechLetterPath
        m_IntroMusic.OpenMedia(AppPath() & "music\lettertrain\introtrain.wav")
        m_CorrectSnd.OpenMedia(AppPath() & "sfx\lettertrain\correct.wav")
        m_WrongSnd.OpenMedia(AppPath() & "sfx\lettertrain\wrong.wav")
        m_TrainSnd.OpenMedia(AppPath() & "sfx\lettertrain\train.wav")
        m_TrainCollisionSnd.OpenMedia(AppPath() & "sfx\lettertrain\collision.wav")
        m_TrainWhistleSnd.OpenMedia(AppPath() & "sfx\lettertrain\trainwhistle.wav")
    End Sub

    Private Sub LetterTrain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers are stopped first so no tick can run against sprites or sounds released below.
        StopTimers()
        RemoveHandler m_TrainMoveTimer.Tick, AddressOf TrainMoveTimer_Tick
        RemoveHandler m_TrainFrameTimer.Tick, AddressOf TrainFrameTimer_Tick
        RemoveHandler m_WreckTimer.Tick, AddressOf WreckTimer_Tick
        RemoveHandler m_DoneTimer.Tick, AddressOf DoneTimer_Tick
        m_BgImage.CleanUp()
        m_Image.CleanUp()
        m_Train.CleanUp()
        m_TrainWreck.CleanUp()
        m_NoneLetter.CleanUp()
        m_Obstacle.CleanUp()
        Dim oneLetter As SpriteClass
        For Each oneLetter In m_Letters
            oneLetter.CleanUp()
        Next
        Dim oneAllLetter As SpriteClass
        For Each oneAllLetter In m_AllLetters
            oneAllLetter.CleanUp()
        Next
        m_IntroMusic.CloseMedia()
        m_CorrectSnd.CloseMedia()
        m_WrongSnd.CloseMedia()
        m_TrainSnd.CloseMedia()
        m_TrainCollisionSnd.CloseMedia()
        m_TrainWhistleSnd.CloseMedia()
        If Not (m_TrainRegion Is Nothing) Then
            m_TrainRegion.Dispose()
        End If
    End Sub

    Private Sub StopTimers()
        NewGameTimer.Stop()
        m_TrainMoveTimer.Stop()
        m_TrainFrameTimer.Stop()
        m_WreckTimer.Stop()
        m_DoneTimer.Stop()
        ' Rewinds the completion sequence so the next finished word starts again with the word
        ' speech.
        m_DoneEvent = 1
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID), g_Profile.m_Mascot(GetMixID))

        Dim iHeight As Single
        Dim iWidth As Single
        Dim iX, iY As Single
        Dim iRect As Rectangle
        Dim i As Integer
        iHeight = 10

        m_BgImage.SetRect(Me.ClientRectangle)
        m_ImagePosRect.Width = 10
        ' The picture and word letters share one row: 20% of the client height tall, its top 5%
        ' down.
        m_ImagePosRect.Height = Me.ClientRectangle.Height * 0.2
        m_ImagePosRect.Y = Me.ClientRectangle.Height * 0.05

        ' setup train sprite
        m_Train.SetHeight(Me.ClientRectangle.Height * 0.2)
        ' Puts the train's bottom edge m_ILowHeight above the client bottom.
        m_Train.m_Rect.Y = Me.ClientRectangle.Height - m_Train.m_Rect.Height - m_ILowHeight
        ' setup wreck sprite
        m_TrainWreck.SetHeight(Me.ClientRectangle.Height * 0.2)
        m_TrainWreck.m_Rect.Y = m_Train.m_Rect.Y
        ' setup obstacle sprite
        m_Obstacle.SetHeight(m_Train.m_Rect.Height * 0.6)
        ' The obstacle is 60% of the train's height with its top 36% down the train, so it sits
        ' inside the train's band and the repainted region.
        m_Obstacle.m_Rect.Y = m_Train.m_Rect.Y + m_Train.m_Rect.Height * 0.36

        ' setup letter table pos rect for all letters
        iX = Me.ClientRectangle.Width * 0.1
        iY = m_ImagePosRect.Bottom + Me.ClientRectangle.Height * 0.1
        ' The table spans the middle 80% of the width in five columns; for an 800-pixel-wide
        ' client, iX starts at 80 and each cell is 128 wide.
        iWidth = (Me.ClientRectangle.Width - (iX * 2)) / 5
        iHeight = (m_Train.m_Rect.Y - iY) / 2.5

        m_AllLettersPos.Clear()
        For i = 1 To 10
            iRect = New Rectangle(iX, iY, iWidth, iHeight)
            m_AllLettersPos.Add(iRect)
            iX = iX + iWidth
            ' After the fifth cell the column resets and iY moves down one cell, giving two rows
            ' of five.
            If i = 5 Then
                iX = Me.ClientRectangle.Width * 0.1
                iY = iY + iHeight
            End If
        Next

        ' setup train region 
        m_TrainRegion = New Region(New Rectangle(0, m_Train.m_Rect.Y, Me.ClientRectangle.Width, m_Train.m_Rect.Height))
        m_TrainMoveTimer.Interval = 50
        m_TrainFrameTimer.Interval = 250
    End Sub

    Public Overrides Sub NewGame()
        StopTimers()
        m_DoneTimer.Interval = 1200
        ' Starts the train almost fully off the left edge, with only 5% of it showing.
        m_Train.m_Rect.X = -m_Train.m_Rect.Width * 0.95
        m_Train.ResetTimer()
        m_Train.m_bVisible = True

        ' The wreck waits hidden just past the right edge until a collision moves it onto the
        ' train.
        m_TrainWreck.m_Rect.X = Me.ClientRectangle.Width + 1
        m_TrainWreck.SetFrame(0)
        m_TrainWreck.m_bVisible = False

        ' loads new word and sets new letter images and postions
        Dim aWordData As WordDataClass = m_WordList.NextWord
        ' Frees the previous word's letter sprites before new ones are loaded into the same
        ' collection.
        CleanUpSpriteColl(m_Letters)
        LoadWordAndLetterImage(Me, aWordData, m_Image, m_Letters)
        m_Image.SetHeight(m_ImagePosRect.Height)
        m_NoneLetter.SetHeight(m_ImagePosRect.Height)
        SetupWordLetters()

        ' loads random letter table and sets new letter images and postions
        LoadLetterTable()
        ' The table stays hidden until AnimTimer's second tick, after the word has been spoken.
        ToogleLetterTable(False)
        SetDefaultLetterSpeech(m_AllLetters)

        ' loads right (level 1) or wrong (level 2+) speach for word letters
        SetLetterSpeech(aWordData, m_Letters, True)

        m_WagonLetters.Clear()
        m_LetterIndex = 1
        ' The obstacle starts at width divided by letter count, but never nearer than half the
        ' width: with width 1000 and 4 letters, 250 is raised to 500, and with 1 letter it stays
        ' at 1000.
        m_Obstacle.m_Rect.X = Me.ClientRectangle.Width / m_Letters.Count
        If (m_Obstacle.m_Rect.X < (Me.ClientRectangle.Width * 0.5)) Then
            m_Obstacle.m_Rect.X = (Me.ClientRectangle.Width * 0.5)
        End If
        ' Level 0 gives speed 20, level 1 gives 30, and every other level keeps 50.
        m_TrainSpeed = 50
        If (g_Profile.m_Level(GetMixID) = 0) Then
            m_TrainSpeed = 20
        End If
        If (g_Profile.m_Level(GetMixID) = 1) Then
            m_TrainSpeed = 30
        End If
        If (g_Profile.m_Level(GetMixID) = 2) Then
            m_TrainSpeed = 50
        End If
        m_Train.m_XMov = m_TrainSpeed
        AnimTimer.Interval = 100
        ' On the first round the delay is 100 ms plus the length of m_HelpSpeech plus 1500.
        If (AnimTimer.Tag = 0) Then
            AnimTimer.Interval = AnimTimer.Interval + (m_HelpSpeech.Length + 1500)
        End If
        AnimTimer.Tag = 1
        AnimTimer.Start()
        Me.Refresh()
    End Sub

    Private Sub SetDefaultLetterSpeech(ByRef aLetterColl As Collection)
        Dim oneSprite As SpriteClass
        For Each oneSprite In aLetterColl
            ' Each letter's speech file name is the letter's text followed by "1.wav" in the
            ' speech folder.
            oneSprite.LoadSpeech(m_LetterSpeechPath & oneSprite.m_Text & "1.wav")
        Next
    End Sub

    Private Sub LoadLetterTable()
        Dim i As Integer
        Dim aSprite As SpriteClass
        Dim aRect As Rectangle

        CleanUpSpriteColl(m_AllLetters)
        ' Above level 0 the table is filled to ten with random letters; at level 0 it holds only
        ' the word's letters plus two random ones.
        If (g_Profile.m_Level(GetMixID) > 0) Then
            LoadRndLetters(Me, m_AllLetters, 10 - m_Letters.Count)
        Else
            LoadRndLetters(Me, m_AllLetters, 2)
        End If
        Dim oneSprite As SpriteClass
        For Each oneSprite In m_Letters
            aSprite = LoadLetterImage(Me, oneSprite.m_Text)
            m_AllLetters.Add(aSprite)
        Next
        ' Shuffling mixes the word's letters in with the random ones before each sprite takes the
        ' slot of its own index.
        ShuffleCollection(m_AllLetters)
        For i = 1 To m_AllLetters.Count
            aRect = m_AllLettersPos.Item(i)
            aSprite = m_AllLetters.Item(i)
            aSprite.PlaceInRect(aRect)
        Next
    End Sub

    ''' <summary>
    ''' Copies g_Alfabet, shuffles the copy and loads the first aNumToLoad entries, so each random
    ''' pick comes from a different position.
    ''' </summary>
    Private Function LoadRndLetters(ByRef aForm As Form, ByRef aLetterSpriteColl As Collection, ByVal aNumToLoad As Integer, Optional ByVal aClearOld As Boolean = False) As Boolean
        Dim aLetters As Collection = New Collection
        Dim aLetter As String
        Dim oldSprite As SpriteClass
        Dim i As Integer
        Dim newSprite As SpriteClass
        For Each aLetter In g_Alfabet
            aLetters.Add(aLetter)
        Next
        ShuffleCollection(aLetters)
        If aClearOld Then
            For Each oldSprite In aLetterSpriteColl
                oldSprite.CleanUp()
            Next
            aLetterSpriteColl.Clear()
        End If
        For i = 1 To aNumToLoad
            If i > aLetters.Count Then
                ' Asking for more letters than the alphabet holds returns False, keeping the
                ' sprites already added.
                Return False
            End If
            newSprite = LoadLetterImage(aForm, CStr(aLetters(i)))
            aLetterSpriteColl.Add(newSprite)
        Next
        Return True
    End Function

    Private Sub ToogleLetterTable(ByVal aVisibleFlag As Boolean)
        Dim oneSprite As SpriteClass
        For Each oneSprite In m_AllLetters
            oneSprite.m_bVisible = aVisibleFlag
        Next
    End Sub

    Private Sub SetupWordLetters()
        Dim iX As Single = 0
        Dim oneSprite As SpriteClass
        For Each oneSprite In m_Letters
            oneSprite.SetHeight(m_ImagePosRect.Height)
            iX = iX + oneSprite.m_Rect.Width
        Next
        ' Centres the letters and puts the picture to their left: with width 800, a 100-wide
        ' picture and letters 300 wide, the picture starts at 150 and the letters span 250 to 550.
        iX = Me.ClientRectangle.Width / 2 - m_Image.m_Rect.Width - iX / 2
        m_Image.SetPos(iX, m_ImagePosRect.Y)
        iX = iX + m_Image.m_Rect.Width
        For Each oneSprite In m_Letters
            oneSprite.SetPos(iX, m_Image.m_Rect.Y)
            ' Hidden letters are drawn as m_NoneLetter placeholders by OnPaint until they are
            ' guessed.
            oneSprite.m_bVisible = False
            iX = iX + oneSprite.m_Rect.Width
        Next
    End Sub

    Private Sub LetterTrain_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        Dim aSprite As SpriteClass
        ' Only the first table sprite under the click is judged, because Exit For follows both
        ' right and wrong answers.
        For Each aSprite In m_AllLetters
            If (aSprite.IsUnder(e.X, e.Y)) Then
                If (m_LetterIndex > m_Letters.Count) Then
                    Return
                End If
                Dim aLetter As SpriteClass = m_Letters(m_LetterIndex)
                ' The comparison ignores case, and any table sprite with the right text counts,
                ' including a random duplicate of a word letter.
                If (UCase$(aSprite.m_Text) = UCase$(aLetter.m_Text)) Then
                    aLetter.PlaySpeech()
                    aSprite.m_bVisible = False
                    aLetter.m_bVisible = True
                    m_LetterIndex += 1
                    ' Each correct letter pushes the obstacle right by width/(count+1): with width
                    ' 1000 and 4 letters, it moves 200 each time.
                    m_Obstacle.m_Rect.X += Me.ClientRectangle.Width / (m_Letters.Count + 1)
                    If (m_LetterIndex > m_Letters.Count) Then
                        ' A finished word parks the train in the centre and stops it, but the move
                        ' timer keeps running, so the wagons still follow once DoneTimer adds
                        ' them.
                        m_Train.m_Rect.X = (Me.ClientRectangle.Width / 2) - (m_Train.m_Rect.Width / 2)
                        m_Train.m_XMov = 0
                        ' Puts the obstacle two train widths beyond the right edge, out of view
                        ' while the train leaves.
                        m_Obstacle.m_Rect.X = Me.ClientRectangle.Width + m_Train.m_Rect.Width * 2
                        m_DoneTimer.Start()
                    End If
                    Me.Refresh()
                Else
                    m_WrongSnd.PlayMedia()
                End If
                Exit For
            End If
        Next
        If (m_Image.IsUnder(e.X, e.Y)) Then
            m_Image.PlaySpeech()
        End If
        If (m_Train.IsUnder(e.X, e.Y)) Then
            m_TrainWhistleSnd.PlayMedia()
        End If
    End Sub

    Private Sub LetterTrain_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim aSprite As SpriteClass
        For Each aSprite In m_AllLetters
            If (aSprite.IsUnder(e.X, e.Y)) Then
                ' Switches to the hand cursor over the clickable items: table letters, the picture
                ' and the train.
                Me.Cursor = System.Windows.Forms.Cursors.Hand
                Exit For
            End If
        Next
        If (m_Image.IsUnder(e.X, e.Y)) Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        End If
        If (m_Train.IsUnder(e.X, e.Y)) Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Skips a paint that starts while another is still drawing.
        If (m_IsPainting) Then
            Return
        End If
        m_IsPainting = True
        Dim aLetter As SpriteClass
        Dim aPos As Single

        m_BgImage.Draw(e.Graphics)
        m_Image.Draw(e.Graphics)
        m_Obstacle.Draw(e.Graphics)
        ' Wagons are table sprites, so they are drawn in this loop, before and therefore under the
        ' train.
        For Each aLetter In m_AllLetters
            aLetter.Draw(e.Graphics)
        Next
        m_Train.Draw(e.Graphics)
        m_TrainWreck.Draw(e.Graphics)
        ' aPos tracks where the next placeholder goes, leaving a 5-pixel gap after each letter or
        ' placeholder.
        aPos = m_Image.m_Rect.Right
        For Each aLetter In m_Letters
            If (aLetter.m_bVisible) Then
                aLetter.Draw(e.Graphics)
                aPos = aLetter.m_Rect.Right + 5
            Else
                m_NoneLetter.m_Rect.X = aPos
                m_NoneLetter.m_Rect.Y = aLetter.m_Rect.Y
                m_NoneLetter.Draw(e.Graphics)
                aPos = aPos + m_NoneLetter.m_Rect.Width + 5
            End If
        Next
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        m_IsPainting = False
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Tag 1 speaks the word and waits its length plus 1500 ms; the next tick starts the train,
        ' music and table.
        If (AnimTimer.Tag = 1) Then
            AnimTimer.Interval = 1500 + m_Image.SpeechLen
            m_Image.PlaySpeech()
            AnimTimer.Tag = 2
        Else
            AnimTimer.Stop()
            m_TrainMoveTimer.Start()
            m_TrainFrameTimer.Start()
            m_IntroMusic.PlayMedia()
            ToogleLetterTable(True)
            Me.Refresh()
        End If
    End Sub

    Private Sub TrainFrameTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The train changes frames every 250 ms, independent of its 50 ms movement ticks.
        m_Train.NextFrame(True)
    End Sub

    Private Sub TrainMoveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        m_Train.Update()
        Dim i As Integer
        Dim wagon As SpriteClass
        ' Each wagon is centred on its m_WagonMX percentage of the train: with the train at X 100
        ' and 400 wide, wagon 1's centre is at 100 + 7.9% of 400, about 131.6.
        For i = 1 To m_WagonLetters.Count
            wagon = m_WagonLetters.Item(i)
            wagon.SetPos(m_Train.m_Rect.X + (m_WagonMX(i - 1) / 100 * m_Train.m_Rect.Width) - (wagon.m_Rect.Width / 2), wagon.m_Rect.Y)
        Next
        ' A collision counts once the train's right edge passes a third of the way into the
        ' obstacle.
        If (m_Train.m_Rect.Right > (m_Obstacle.m_Rect.Left + (m_Obstacle.m_Rect.Width / 3))) Then ' collision detect
            m_TrainMoveTimer.Stop()
            m_TrainCollisionSnd.PlayMedia()
            m_TrainWreck.m_Rect.X = m_Train.m_Rect.X
            m_TrainWreck.m_bVisible = True
            m_Train.m_bVisible = False
            m_Train.m_XMov = 0
            m_WreckTimer.Start()
        End If
        ' The XMov > 0 test lets the exit start NewGameTimer only once, because XMov is then set
        ' to 0.
        If (m_Train.m_Rect.X > Me.ClientRectangle.Width And m_Train.m_XMov > 0) Then
            m_Train.m_XMov = 0
            NewGameTimer.Start()
        End If
        ' Update forces the invalidated band to repaint at once rather than waiting for the next
        ' paint.
        Me.Invalidate(m_TrainRegion)
        Me.Update()
    End Sub

    Private Sub DoneTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ticks come 1200 ms apart until step 3: step 1 speaks the word, step 2 builds wagons,
        ' step 3 restarts the train, and every later tick speeds it up.
        If (m_DoneEvent = 1) Then
            m_Image.PlaySpeech()
        ElseIf (m_DoneEvent = 2) Then ' add wagons
            Dim iYPos As Single
            Dim oneSprite As SpriteClass
            For Each oneSprite In m_AllLetters
                ' Still-visible table letters are those not used in the word; the first five
                ' become wagons and the rest are hidden.
                If ((oneSprite.m_bVisible) And (m_WagonLetters.Count < m_NumWagons)) Then
                    ' Wagon letters sit with their bottom 23% below 70% of the train's height:
                    ' with the train at Y 400, height 100 and letters 50 tall, Y = 470 − 38.5 =
                    ' 431.5.
                    iYPos = m_Train.m_Rect.Y + m_Train.m_Rect.Height * 0.7
                    iYPos = iYPos - oneSprite.m_Rect.Height * 0.77
                    ' Parked just off the right edge until the next move tick places them along
                    ' the train.
                    oneSprite.SetPos(Me.ClientRectangle.Width + 1, iYPos)
                    m_WagonLetters.Add(oneSprite)
                Else
                    oneSprite.m_bVisible = False
                End If
            Next
            m_TrainWhistleSnd.PlayMedia()
            Me.Refresh()
        ElseIf (m_DoneEvent = 3) Then
            m_TrainSnd.PlayMedia()
            ' The exit starts at three times the level speed, for example 60 at level 0, and ticks
            ' shorten to 250 ms.
            m_Train.m_XMov = m_TrainSpeed * 3
            m_DoneTimer.Interval = 250
        Else
            ' Each later tick multiplies the step by 1.2, so 60 becomes 72, then 86.4.
            m_Train.m_XMov = m_Train.m_XMov * 1.2
        End If
        m_DoneEvent += 1
    End Sub

    Private Sub WreckTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs once per wreck: it shows the second wreck frame and starts NewGameTimer at a 3000
        ' ms interval with Tag 3.
        m_WreckTimer.Stop()
        m_TrainWreck.SetFrame(1)
        NewGameTimer.Interval = 3000
        NewGameTimer.Tag = 3
        NewGameTimer.Start()
        Me.Refresh()
    End Sub
End Class
