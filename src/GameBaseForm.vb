' Base full-screen game window that loads the shared frame, stars, buttons, theme and sounds on
' Load, lays them out, and runs the hover, click and end-of-round flow common to every game.
' GetMixID turns m_GameBaseName into the index used for every per-game setting read from
' g_Profile. The end of a round is a small state machine in NewGameTimer: it lights stars through
' NextStar, plays a reward animation and end music when the row is full, then calls the
' Overridable NewGame. Layout depends on the pixel sizes fixed in Load, and on sprites already
' being loaded when SetupCommonInterface positions them.
Imports System.IO
Imports System.Text
Imports System.Drawing.Printing

Public Class GameBaseForm
    'Common members
    Public m_GameBaseName As String = "teddy"
    ''' <summary>
    ''' Names the subfolders under gfx, sfx, music and wordlists that hold this game's assets and
    ''' word-list levels.
    ''' </summary>
    Public m_GameName As String = "Base"
    Public m_MascotName As String = "speecha"
    Public m_GameType As Integer = 0
    ''' <summary>
    ''' Filled by LoadLevelWordList from the list file chosen for the profile's current level.
    ''' </summary>
    Public m_WordList As New WordList

    'Common graphics
    Public m_Background As New SpriteClass
    Public m_MainFrame As New SpriteClass
    ' The form plays the mascot's speech itself, so its animation does not play it again.
    Public m_Mascot As New SpriteClass With {.m_bUseSpeech = False}
    ''' <summary>
    ''' Border sizes start as fractions of the client area and become pixel values once Load
    ''' multiplies them, e.g. 0.07 * 1080 = 75.6.
    ''' </summary>
    Public m_ILowHeight As Single = 0.07F
    Public m_ITopHeight As Single = 0.045F
    Public m_ISideWidth As Single = 0.0875F
    Public m_StopBtn As New SpriteClass
    Public m_NextBtn As New SpriteClass
    Public m_SaveBtn As New SpriteClass
    Public m_PrintBtn As New SpriteClass
    Public m_InterfaceNumbers As New List(Of SpriteClass)
    Public m_StarList As New List(Of SpriteClass)
    ''' <summary>
    ''' Index of the next star to light, which is also the number of stars already lit; NextStar
    ''' advances it and ResetStars returns it to 0.
    ''' </summary>
    Private m_StarIndex As Integer = 0
    Public m_ThemeName As String = ""
    Public m_ThemePath As String = ""
    Public m_ThemeList As New List(Of String)
    ''' <summary>
    ''' -1 means no theme is chosen yet, so Load shuffles the list and starts at its first entry;
    ''' any other value is applied as a fixed index.
    ''' </summary>
    Public m_ThemeIndex As Integer = -1
    ''' <summary>
    ''' Seeded from the current millisecond (0-999), so it drives theme order, mascot animation and
    ''' reward speech choices.
    ''' </summary>
    Public m_Rnd As New Random(DateTime.Now.Millisecond)

    'End of game music
    Private m_EndMusicList As New List(Of String)
    ''' <summary>
    ''' Position in m_EndMusicList of the next end tune; it wraps to 0 after the last file.
    ''' </summary>
    Private m_EndMusicIndex As Integer = 0

    'Sounds
    Public m_IntroMusic As New MMedia
    Public m_EndMusic As New MMedia
    Public m_HelpSpeech As New MMedia
    Public m_CorrectSnd As New MMedia
    Public m_WrongSnd As New MMedia
    Public m_StarSnd As New MMedia

    Private Sub GameBaseForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.icon
        Me.Bounds = Screen.PrimaryScreen.Bounds

        'Compute borders in pixels
        m_ILowHeight *= Me.ClientRectangle.Height
        ' Runs after Bounds is set to the whole screen, so the fractions scale against full-screen
        ' pixels.
        m_ITopHeight *= Me.ClientRectangle.Height
        m_ISideWidth *= Me.ClientRectangle.Width

        'Setup theme
        LoadThemeList()
        ' A preset index keeps the sorted name order, while -1 shuffles so each run starts on a
        ' random theme.
        If m_ThemeIndex = -1 Then
            ShuffleList(m_ThemeList)
            NextTheme()
        Else
            SetThemeIndex(m_ThemeIndex)
        End If

        'Setup end music
        LoadEndMusic()

        'Load common interface default graphics

        'Main frame
        If IO.File.Exists(AppPath() + "gfx\" + m_GameName + "\frame.png") Then
            ' A game's own frame.png wins over the shared default frame.
            m_MainFrame.Load(AppPath() + "gfx\" + m_GameName + "\frame.png", g_WPerc, g_HPerc, Me)
        Else
            m_MainFrame.Load(AppPath() + "gfx\interface\mainframe0.png", g_WPerc, g_HPerc, Me)
        End If

        'Stars
        Dim T As Integer
        Dim pStar As SpriteClass
        For T = 1 To 5
            pStar = New SpriteClass
            ' Frame 0 is the unlit star and frame 1 the lit one, which NextStar switches to.
            pStar.Load(AppPath() + "gfx\interface\star0.png", g_WPerc, g_HPerc, Me)
            pStar.Load(AppPath() + "gfx\interface\star1.png", g_WPerc, g_HPerc, Me)
            m_StarList.Add(pStar)
        Next

        'Buttons
        m_StopBtn.Load(AppPath() + "gfx\buttons\gamestop0.png", g_WPerc, g_HPerc, Me)
        ' Each button holds a normal frame 0 and a hover frame 1, which MouseMove switches
        ' between.
        m_StopBtn.Load(AppPath() + "gfx\buttons\gamestop1.png", g_WPerc, g_HPerc, Me)
        m_NextBtn.Load(AppPath() + "gfx\buttons\next0.png", g_WPerc, g_HPerc, Me)
        m_NextBtn.Load(AppPath() + "gfx\buttons\next1.png", g_WPerc, g_HPerc, Me)
        m_SaveBtn.Load(AppPath() + "gfx\buttons\save0.png", g_WPerc, g_HPerc, Me)
        m_SaveBtn.Load(AppPath() + "gfx\buttons\save1.png", g_WPerc, g_HPerc, Me)
        m_PrintBtn.Load(AppPath() + "gfx\buttons\print0.png", g_WPerc, g_HPerc, Me)
        m_PrintBtn.Load(AppPath() + "gfx\buttons\print1.png", g_WPerc, g_HPerc, Me)

        'Load sounds
        m_HelpSpeech.OpenMedia(g_SpeechPath + "help\" + m_GameName + ".wav")
        m_CorrectSnd.OpenMedia(AppPath() + "sfx\" + m_GameName + "\correct.wav")
        m_WrongSnd.OpenMedia(AppPath() + "sfx\" + m_GameName + "\wrong.wav")
        m_StarSnd.OpenMedia(AppPath() + "sfx\shared\star1.wav")

        'Reset timer
        NewGameTimer.Tag = 0

    End Sub

    Private Sub GameBaseForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'Start helptext speech and animation
        Dim spSize As Integer = m_HelpSpeech.Length()
        ' The mascot frames are spread over the help speech, e.g. a speech length of 4000 over 8
        ' frames gives 500 per frame; with one frame or none the speed stays at 200.
        Dim pFrames As Integer = m_Mascot.GetNumFrames()
        Dim pSpeed As Integer = 200

        If pFrames > 1 Then pSpeed = CInt(spSize / pFrames)

        ' Whether help is spoken is a per-game profile setting, indexed by GetMixID.
        If g_Profile.m_HelpSpeech(GetMixID()) Then
            m_HelpSpeech.PlayMedia()
        End If

        If m_Mascot.m_bVisible = True Then
            m_Mascot.StartAnim(pSpeed, Me)
        End If

        ' In the demo build DemoTimer limits how long the window stays open.
        If g_Licence.ISDEMO Then DemoTimer.Start()
    End Sub

    Public Function LoadLevelWordList(ByVal aShuffleFlag As Boolean) As Boolean
        'CHECK DATA FILE EXISTS IN APP DATA FOLDER
        Dim fInfo As System.IO.FileInfo
        fInfo = New System.IO.FileInfo(g_DataPath + "wordlists\" + m_GameName + ".dat")
        ' A missing list file is reported and gives False, so the caller can stop before any words
        ' are loaded.
        If Not fInfo.Exists Then
            MsgBox("Saknar: " + g_DataPath + "wordlists\" + m_GameName + ".dat", MsgBoxStyle.Critical)
            Return False
        End If

        'READ ALL INFO FROM A TEXTDOC
        Dim StrHolder(3) As String
        Try
            Dim objReader As New System.IO.StreamReader(fInfo.FullName, System.Text.Encoding.UTF8)
            StrHolder(0) = objReader.ReadLine
            StrHolder(1) = objReader.ReadLine
            StrHolder(2) = objReader.ReadLine
            StrHolder(3) = objReader.ReadLine
            objReader.Close()
            objReader.Dispose()
        Catch ex As Exception
            MsgBox("Error reading level wordlists for: " + g_DataPath + "wordlists\" + m_GameName + ".dat", MsgBoxStyle.Critical)
            Return False
        End Try
        'CHECK WICH LEVEL WE ARE AT AND GET THE APPROIATE VALUE
        Dim pwl As String = StrHolder(3)
        ' Example: level 1 picks StrHolder(1), and level 5 keeps the default StrHolder(3).
        If g_Profile.m_Level(GetMixID()) = 0 Then pwl = StrHolder(0)
        If g_Profile.m_Level(GetMixID()) = 1 Then pwl = StrHolder(1)
        If g_Profile.m_Level(GetMixID()) = 2 Then pwl = StrHolder(2)

        'LOAD 
        Dim pPath As String = g_WordListPath + pwl + ".dat"

        ' The profile's capital-letter setting for this game is passed to WordList, and a load
        ' failure gives False before any shuffle.
        If m_WordList.LoadWordList(pPath, g_Profile.m_Capital(GetMixID())) = False Then Return False
        If aShuffleFlag Then m_WordList.Shuffle()
        Return True
    End Function

    ''' <summary>
    ''' Builds nine number sprites for 1 to 9, each with an "a" and a "b" frame;
    ''' SetupCommonInterface lays them out and MouseMove highlights them, so they must be loaded
    ''' before the layout runs.
    ''' </summary>
    Public Sub LoadInterfaceNumbers()
        Dim pTemp As SpriteClass
        Dim T As Integer
        For T = 1 To 9
            pTemp = New SpriteClass
            pTemp.Load(AppPath() + "gfx\numbers\small\" + T.ToString + "a.png", g_WPerc, g_HPerc, Me)
            pTemp.Load(AppPath() + "gfx\numbers\small\" + T.ToString + "b.png", g_WPerc, g_HPerc, Me)
            ' m_ID carries the digit itself, 1 to 9.
            pTemp.m_ID = T
            m_InterfaceNumbers.Add(pTemp)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the mascot frames with the images named after aMascotName, loads a random reward
    ''' speech, and stores the per-frame time the reward animation uses.
    ''' </summary>
    Public Sub LoadMascotAnim(ByVal aMascotName As String)
        'Load mascot anim
        m_Mascot.CleanUp()
        m_Mascot.m_Text = aMascotName
        Dim T As Integer

        ' Frames are read as name0.png, name1.png and so on, stopping at the first missing number,
        ' so the numbering must have no gaps. A hidden mascot gets no frames.
        If m_Mascot.m_bVisible = True Then
            For T = 0 To 100
                Dim pImage As String = AppPath() + "gfx\mascots\" + Me.m_GameBaseName + "\" + aMascotName + T.ToString + ".png"
                If Not IO.File.Exists(pImage) Then Exit For
                m_Mascot.Load(pImage, g_WPerc, g_HPerc, Me)
            Next
        End If

        'Load mascot speech
        Dim pPath As String = g_SpeechPath + "mascots\rewardspeech" + CStr(m_Rnd.Next(0, 8)) + ".wav"
        Dim pSpeechLen As Integer = m_Mascot.LoadSpeech(pPath)
        Dim pNumFrames As Integer = m_Mascot.GetNumFrames()
        ' m_Data(0) holds the frame interval, e.g. 3000 / 6 = 500. CInt rounds halves to even, so
        ' 4100 / 8 = 512.5 becomes 512.
        If pNumFrames > 0 Then m_Mascot.m_Data(0) = CInt(pSpeechLen / pNumFrames)

        SetupMascot()
    End Sub

    ''' <summary>
    ''' SetHeight runs before the position is set, because the right-edge X is worked out from the
    ''' scaled width.
    ''' </summary>
    Public Overridable Sub SetupMascot()
        ' if image height is 400 and mascot height is 0.22 (22%)
        '             x          88
        m_Mascot.SetHeight(CInt(Me.ClientRectangle.Height * 0.22))

        'Set position at bottom-right
        ' if height is 400 and mascot y 0.72 (72%)
        '            x        288
        m_Mascot.m_Rect.X = Me.ClientRectangle.Width - m_Mascot.m_Rect.Width
        m_Mascot.m_Rect.Y = Me.ClientRectangle.Height * 0.72
    End Sub

    ''' <summary>
    ''' Loads and starts one of four reward animations and returns its speech length, which
    ''' NewGameTimer_Tick uses to wait before the next step.
    ''' </summary>
    Public Function StartRndMascotRewardAnim(Optional ByVal anUseSpeech As Boolean = True) As Integer
        'Set the animation
        Dim pMascotAnim() As String = {"armsup", "clap", "laugh", "wow"}
        ' UBound is 3, so Next(0, 4) can pick any of the four names.
        Dim pAnim As String = pMascotAnim(m_Rnd.Next(0, UBound(pMascotAnim) + 1))
        ' A mascot whose name starts with "boy" or "girl" keeps that prefix, e.g. "boy" + "clap"
        ' gives "boyclap". That new name still starts with "boy", so the prefix carries over to
        ' later rewards.
        If m_Mascot.m_Text.StartsWith("boy") Then pAnim = "boy" + pAnim
        If m_Mascot.m_Text.StartsWith("girl") Then pAnim = "girl" + pAnim
        LoadMascotAnim(pAnim)

        'Start anim
        Dim pSpeechLen As Integer = m_Mascot.SpeechLen()
        If anUseSpeech Then m_Mascot.PlaySpeech()
        ' The interval stored by LoadMascotAnim keeps the animation the same length as the speech.
        If m_Mascot.m_bVisible = True Then m_Mascot.StartAnim(m_Mascot.m_Data(0), Me)

        'Return the speech length
        Return pSpeechLen
    End Function

    Public Sub LoadThemeList()
        ' Unlike LoadEndMusic there is no Try here, so the game's gfx folder must exist when Load
        ' calls this.
        Dim di As New IO.DirectoryInfo(AppPath() + "gfx\" + m_GameName + "\")
        Dim diar1 As IO.DirectoryInfo() = di.GetDirectories()

        m_ThemeList.Clear()
        Dim dra As IO.DirectoryInfo
        For Each dra In diar1
            ' Full paths are stored, and NextTheme and SetThemeIndex take the theme name from the
            ' last folder of the path.
            m_ThemeList.Add(dra.FullName)
        Next dra
        ' Theme indexes count in name order, whatever order the file system lists them in
        m_ThemeList.Sort(StringComparer.OrdinalIgnoreCase)
    End Sub

    Private Sub LoadEndMusic()
        m_EndMusicList.Clear()

        ' A missing music folder leaves the list empty, and PlayRndEndMusic then returns 1 without
        ' playing.
        Try
            Dim di As New IO.DirectoryInfo(AppPath() + "music\" + m_GameName + "\")
            Dim aryFi As IO.FileInfo() = di.GetFiles("end*.wav")
            Dim fi As IO.FileInfo

            For Each fi In aryFi
                m_EndMusicList.Add(fi.FullName)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub GameBaseForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The timers are stopped first, so no tick reaches the sprites and sounds once they are
        ' released below.
        AnimTimer.Stop()
        NewGameTimer.Stop()
        m_Background.CleanUp()

        'Common dispose
        m_MainFrame.CleanUp()
        m_Mascot.CleanUp()
        m_StopBtn.CleanUp()
        m_NextBtn.CleanUp()
        m_SaveBtn.CleanUp()
        m_PrintBtn.CleanUp()
        CleanUpSpriteList(m_StarList)
        CleanUpSpriteList(m_InterfaceNumbers)

        'Common sounds
        m_IntroMusic.CloseMedia()
        m_EndMusic.CloseMedia()
        m_HelpSpeech.CloseMedia()
        m_CorrectSnd.CloseMedia()
        m_WrongSnd.CloseMedia()
        m_StarSnd.CloseMedia()
    End Sub

    Private Sub GameBaseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Escape
                Me.Close()
        End Select
    End Sub

    Private Sub GameBaseForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Every move first resets the cursor and all button frames, so only the control under the
        ' mouse right now shows as hovered.
        Me.Cursor = Cursors.Default
        'Reset buttons to frame 0
        m_StopBtn.SetFrame(0)
        m_NextBtn.SetFrame(0)
        m_SaveBtn.SetFrame(0)
        m_PrintBtn.SetFrame(0)

        'Is mouse cursor using hand
        If m_Mascot.IsUnder(e.X, e.Y) Then
            Me.Cursor = Cursors.Hand
        End If
        If m_StopBtn.IsUnder(e.X, e.Y) Then
            m_StopBtn.SetFrame(1)
            Me.Cursor = Cursors.Hand
        End If
        If m_NextBtn.IsUnder(e.X, e.Y) Then
            m_NextBtn.SetFrame(1)
            Me.Cursor = Cursors.Hand
        End If
        If m_SaveBtn.IsUnder(e.X, e.Y) Then
            m_SaveBtn.SetFrame(1)
            Me.Cursor = Cursors.Hand
        End If
        If m_PrintBtn.IsUnder(e.X, e.Y) Then
            m_PrintBtn.SetFrame(1)
            Me.Cursor = Cursors.Hand
        End If
        Dim pNumber As SpriteClass
        ' The scan stops at the first number under the cursor, so at most one number is
        ' highlighted per move.
        For Each pNumber In m_InterfaceNumbers
            pNumber.SetFrame(0)
            If pNumber.IsUnder(e.X, e.Y) Then
                pNumber.SetFrame(1)
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next
    End Sub

    Private Sub GameBaseForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Stop is checked first, so it wins over the mascot and Next where they overlap.
        If m_StopBtn.IsUnder(e.X, e.Y) Then
            Me.Close()
            Exit Sub
        End If

        'Is user clicking under mascot
        If m_Mascot.IsUnder(e.X, e.Y) Then
            m_HelpSpeech.PlayMedia()
            ' A click uses a fixed 200 speed instead of the speech-based speed used in Shown.
            m_Mascot.StartAnim(200, Me)
            Exit Sub
        End If

        If m_NextBtn.IsUnder(e.X, e.Y) Then
            NewGame()
        End If
    End Sub

    ''' <summary>
    ''' Cycles through the themes one by one. When the end of the list is passed, the index wraps to
    ''' 0 and the list is reshuffled, so every theme is used once before any repeats.
    ''' </summary>
    Public Sub NextTheme()
        m_ThemeIndex += 1
        If m_ThemeIndex >= m_ThemeList.Count Then
            m_ThemeIndex = 0
            ShuffleList(m_ThemeList)
        End If

        ' With no themes the path, name and intro music stay as they were.
        If m_ThemeList.Count = 0 Then Exit Sub
        m_ThemePath = m_ThemeList.Item(m_ThemeIndex)
        'Theme name is equal to last directory in theme path
        Dim pDi As New IO.DirectoryInfo(m_ThemePath)
        m_ThemeName = pDi.Name

        'Set music next music
        m_IntroMusic.OpenMedia(AppPath() + "music\" + m_GameName + "\" + m_ThemeName + "\intro.mp3")
    End Sub

    ''' <summary>
    ''' Applies a given index without shuffling. An index past the end falls back to 0, and there is
    ''' no check for values below 0.
    ''' </summary>
    Public Sub SetThemeIndex(ByVal anIndex As Integer)
        m_ThemeIndex = anIndex
        If m_ThemeIndex >= m_ThemeList.Count Then
            m_ThemeIndex = 0
        End If

        If m_ThemeList.Count = 0 Then Exit Sub
        m_ThemePath = m_ThemeList.Item(m_ThemeIndex)
        'Theme name is equal to last directory in theme path
        Dim pDi As New IO.DirectoryInfo(m_ThemePath)
        m_ThemeName = pDi.Name

        'Set music next music
        m_IntroMusic.OpenMedia(AppPath() + "music\" + m_GameName + "\" + m_ThemeName + "\intro.mp3")
    End Sub

    ''' <summary>
    ''' Maps the base name to 1-5. Any other name reaches End Function and returns the Integer
    ''' default 0.
    ''' </summary>
    Public Function GetMixID() As Integer
        Select Case m_GameBaseName
            Case "teddy" : Return 1
            Case "puzzle" : Return 2
            Case "numbers" : Return 3
            Case "letters" : Return 4
            Case "words" : Return 5
        End Select
    End Function


    ''' <summary>
    ''' Stop's visibility comes from the per-game profile setting, while Next, Save and Print follow
    ''' the arguments.
    ''' </summary>
    Public Sub ToogleCommonButtons(ByVal aStopBtn As Boolean, ByVal aNextBtn As Boolean, Optional ByVal aSaveBtn As Boolean = False, Optional ByVal aPrintBtn As Boolean = False)
        m_StopBtn.m_bVisible = g_Profile.m_GameStopBtn(GetMixID())
        m_NextBtn.m_bVisible = aNextBtn
        m_SaveBtn.m_bVisible = aSaveBtn
        m_PrintBtn.m_bVisible = aPrintBtn
    End Sub

    Public Sub SetupCommonInterface(ByRef aForm As Form, Optional ByVal aUseMainFrame As Boolean = True)
        'Setup common interface

        'get screen and board size
        Dim pSW, pSH As Integer

        ' Pixel sizes are the base values times g_WPerc or g_HPerc, so the layout scales with the
        ' screen.
        Dim pSpacing As Integer = 10 * g_HPerc
        Dim pBH(), pBW() As Integer
        pBW = {135 * g_WPerc, 135 * g_WPerc}
        pBH = {60 * g_HPerc, 60 * g_HPerc}

        Dim pBorder As Integer
        pSW = aForm.ClientRectangle.Width
        pSH = aForm.ClientRectangle.Height

        'Main  frame
        pBorder = m_MainFrame.m_ID
        m_MainFrame.SetRect(aForm.ClientRectangle)
        ' m_DataRect keeps the border strip size, 135 wide and 60 high before scaling.
        m_MainFrame.m_DataRect.Width = pBW(pBorder)
        m_MainFrame.m_DataRect.Height = pBH(pBorder)
        m_MainFrame.m_bVisible = aUseMainFrame

        'Interface numbers
        If m_InterfaceNumbers.Count > 0 Then
            ' Numbers are 9.5% of the client height, and SetHeight scales each width before it is
            ' added up.
            Dim nHeight As Integer = Me.ClientRectangle.Height * 0.095
            Dim nXOff As Integer = 0
            Dim nYOff As Integer = 0
            Dim nRowWidth As Integer = 0
            Dim nXSpace As Integer = 15 * g_WPerc

            'compute number line total width
            For Each pNum As SpriteClass In m_InterfaceNumbers
                pNum.SetHeight(nHeight)
                nRowWidth += pNum.m_Rect.Width
                nRowWidth += nXSpace
            Next
            'remove spacing at the end
            nRowWidth = nRowWidth - (nXSpace * 0.5)

            'Set start
            nXOff = (Me.ClientRectangle.Width * 0.5) - (nRowWidth * 0.5)
            nYOff = (Me.ClientRectangle.Height * 0.8) '8/10 height

            'setup positions
            For Each pNum As SpriteClass In m_InterfaceNumbers
                pNum.SetPos(nXOff, nYOff)
                nXOff += pNum.m_Rect.Width
                nXOff += nXSpace
            Next
        End If

        'Common Buttons positions
        m_StopBtn.SetHeight(80 * g_HPerc)
        m_StopBtn.SetPos(10 * g_HPerc, 10 * g_HPerc)
        m_NextBtn.SetHeight(m_StopBtn.m_Rect.Height)
        ' Next's centre falls on pSW - pBW / 2, the middle of the right border strip.
        m_NextBtn.SetPos(pSW - m_NextBtn.m_Rect.Width * 0.5 - pBW(pBorder) * 0.5, m_StopBtn.m_Rect.Y)
        m_SaveBtn.SetHeight(m_StopBtn.m_Rect.Height)
        ' Save is centred in the left border strip and placed two button heights plus a gap above
        ' the vertical middle.
        m_SaveBtn.SetPos(pBW(pBorder) * 0.5 - m_SaveBtn.m_Rect.Width * 0.5, pSH * 0.5 - m_StopBtn.m_Rect.Height * 2 - pSpacing)
        m_PrintBtn.SetHeight(m_StopBtn.m_Rect.Height)
        ' Print sits at Stop's X, 30 scaled pixels below Next's bottom edge.
        m_PrintBtn.SetPos(m_StopBtn.m_Rect.X, m_NextBtn.m_Rect.Bottom + (30 * g_HPerc))

        'Center stars on board
        Dim pStarsWidth As Integer = 0
        Dim pStarsX As Integer = 0
        For Each pStar As SpriteClass In m_StarList
            pStarsWidth += pStar.m_Rect.Width
        Next

        ' The extra quarter gives each star a gap of a quarter of its width. Example: five 40-wide
        ' stars give 250, so on a 1920-wide screen the row starts at 835 and steps by 50.
        pStarsWidth = pStarsWidth + (pStarsWidth * 0.25) 'incelude star width for spacing
        pStarsX = (pSW * 0.5) - (pStarsWidth * 0.5)
        For Each pStar As SpriteClass In m_StarList
            ' Each star is centred vertically in the bottom border strip.
            pStar.SetPos(pStarsX, pSH - (pBH(pBorder) * 0.5) - (pStar.m_Rect.Height * 0.5))
            pStarsX = pStarsX + (pStar.m_Rect.Width * 1.25)
        Next
    End Sub

    ''' <summary>
    ''' The base does nothing; NewGameTimer_Tick and the Next button call this to start a round.
    ''' </summary>
    Public Overridable Sub NewGame()
        'Override it ...
    End Sub

    ''' <summary>
    ''' Each state sets the wait before the next tick. State 0 lights a star and goes to 3 if stars
    ''' remain, or to 1 when the row is full (or has no stars). State 1 plays the reward, state 2
    ''' plays the end music, and state 3 stops, resets the stars and starts a new game.
    ''' </summary>
    Public Sub NewGameTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewGameTimer.Tick
        Select Case Me.NewGameTimer.Tag
            Case 0
                NewGameTimer.Interval = 1500
                Me.NewGameTimer.Tag = 1
                If NextStar() Then
                    Me.NewGameTimer.Tag = 3
                End If
            Case 1
                ' The wait is the reward speech length plus one second, so the end music starts
                ' after the speech.
                NewGameTimer.Interval = StartRndMascotRewardAnim() + 1000
                Me.NewGameTimer.Tag = 2
            Case 2
                ' With no end music PlayRndEndMusic returns 1, giving a 1001 wait.
                NewGameTimer.Interval = PlayRndEndMusic() + 1000
                Me.NewGameTimer.Tag = 3
            Case Else
                NewGameTimer.Stop()
                NewGameTimer.Interval = 1000
                Me.NewGameTimer.Tag = 0
                ResetStars()
                NewGame()
        End Select
    End Sub

    Public Sub DemoTimer_Tick_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DemoTimer.Tick
        ' Stopped before the modal box, because the timer would keep ticking while the box is
        ' open.
        DemoTimer.Stop()
        MsgBox("Time limited demo", MsgBoxStyle.Information, g_Title)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lights the next star and plays its sound, returning True only while unlit stars remain.
    ''' Example with five stars: index 3 lights star 3, moves to 4 and returns True; index 4 lights
    ''' star 4, moves to 5 and returns False.
    ''' </summary>
    Public Function NextStar() As Boolean
        If m_StarList.Count = 0 Then Return False
        If m_StarIndex >= m_StarList.Count Then Return False

        m_StarList.Item(m_StarIndex).SetFrame(1)
        m_StarSnd.PlayMedia()

        m_StarIndex = m_StarIndex + 1
        If m_StarIndex >= m_StarList.Count Then Return False

        Return True 'More to come.
    End Function

    ''' <summary>
    ''' Only a full row is cleared, so partial progress carries over from one game to the next.
    ''' </summary>
    Private Sub ResetStars()
        If m_StarIndex >= m_StarList.Count Then
            m_StarIndex = 0

            'Reset all stars ready for a new check
            For Each pStar As SpriteClass In m_StarList
                pStar.SetFrame(0)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Plays the end tunes in list order, wrapping at the end, and returns the length to wait. It
    ''' returns 1 when there are no files or the profile turns end music off for this game.
    ''' </summary>
    Public Function PlayRndEndMusic() As Integer
        If m_EndMusicList.Count = 0 Then Return 1
        'End music from all themes
        If g_Profile.m_EndMusic(GetMixID()) = 0 Then Return 1

        Dim pFile As String = m_EndMusicList.Item(m_EndMusicIndex)
        m_EndMusic.OpenMedia(pFile)
        Dim pLength As Integer = m_EndMusic.Length()
        ' A non-positive length becomes 1, so the caller's interval stays at least 1001.
        If pLength <= 0 Then pLength = 1
        m_EndMusic.PlayMedia()

        m_EndMusicIndex += 1
        If m_EndMusicIndex >= m_EndMusicList.Count Then
            m_EndMusicIndex = 0
        End If

        'returns end music length in milliseconds
        Return pLength
    End Function

    ''' <summary>
    ''' Stars come back only when m_bActive is set, which only ToogleCommonExtras sets, so stars
    ''' turned off there stay hidden.
    ''' </summary>
    Public Sub ToogleCommonInterface(ByVal isVisible As Boolean)
        m_MainFrame.m_bVisible = isVisible
        m_Mascot.m_bVisible = isVisible
        m_StopBtn.m_bVisible = isVisible
        m_NextBtn.m_bVisible = isVisible
        m_SaveBtn.m_bVisible = isVisible
        m_PrintBtn.m_bVisible = isVisible
        For Each pStar As SpriteClass In m_StarList
            pStar.m_bVisible = False
            If isVisible Then pStar.m_bVisible = pStar.m_bActive
        Next
    End Sub

    ''' <summary>
    ''' Sets both visibility and m_bActive on the stars, which later ToogleCommonInterface calls use
    ''' to decide whether to show them.
    ''' </summary>
    Public Sub ToogleCommonExtras(ByVal aStar As Boolean, Optional ByVal aMascot As Boolean = False)
        For Each pStar As SpriteClass In m_StarList
            pStar.m_bVisible = aStar
            pStar.m_bActive = aStar
        Next
        m_Mascot.m_bVisible = aMascot
    End Sub

    Public Sub PrintForm()
        ' Repaints and pumps messages first, so the captured image shows the current screen.
        Me.Refresh()
        Application.DoEvents()

        'Create a print form on memory
        Dim pPrintCls As New PrintFormClass
        pPrintCls.GetFormImage(Me)

        'Add printform events
        AddHandler PrintDocument1.PrintPage, AddressOf pPrintCls.m_PrintDocument_PrintPage

        PrintDocument1.DefaultPageSettings.Landscape = True
        Try
            If PrintDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                ' Copies the printer picked in the dialog onto the document before printing.
                PrintDocument1.PrinterSettings.PrinterName = PrintDialog1.PrinterSettings.PrinterName
                PrintDocument1.Print()
            End If
        Finally
            'Remove printform events
            RemoveHandler PrintDocument1.PrintPage, AddressOf pPrintCls.m_PrintDocument_PrintPage
        End Try
        Application.DoEvents()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Paint order sets the layering: frame, then numbers, then stars, then the mascot on top.
    ''' </summary>
    Public Sub DrawCommonMainFrame(ByRef aGfx As Graphics)
        'Draw mainframe
        m_MainFrame.Draw(aGfx)

        'Draw interface buttons if any available
        For Each pNumber As SpriteClass In m_InterfaceNumbers
            pNumber.Draw(aGfx)
        Next

        For Each pStar As SpriteClass In m_StarList
            pStar.Draw(aGfx)
        Next

        'Draw mascot (on top of mainframe)
        m_Mascot.Draw(aGfx)
    End Sub

    ''' <summary>
    ''' Kept apart from DrawCommonMainFrame, so the caller chooses when the buttons are painted
    ''' relative to the rest of the scene.
    ''' </summary>
    Public Sub DrawCommonButtons(ByRef aGfx As Graphics)
        'Draw the common buttons
        m_StopBtn.Draw(aGfx)
        m_NextBtn.Draw(aGfx)
        m_SaveBtn.Draw(aGfx)
        m_PrintBtn.Draw(aGfx)
    End Sub

End Class
