''' <summary>
''' Shows a full-screen options grid of five visible rows, each a game picture followed by ten
''' setting buttons. It loads the settings from g_Profile when opened, then writes them back and
''' saves the profile when closed. Loading runs in a fixed order: graphics first, then SetupForm,
''' which sizes rows from the loaded sprites, then ProfileToInterface. Each setting is held in a
''' sprite's m_ID: clicks cycle or toggle it, MouseMove highlights the button under the pointer and
''' shows its caption, and Paint draws an off mark over toggles at 0. Every list has six entries,
''' but index 0 is never drawn or clicked; its menu-stop slot follows the lock buttons instead.
''' </summary>
Public Class OptionsForm

    'Declarations
    '-------------------------------------------------------------
    Private Const NUM_OPT = 6
    ''' <summary>
    ''' Stays -1 unless GameBtn_Click copies a button's Tag into it just before closing the form.
    ''' </summary>
    Public m_MenuId As Integer = -1
    ''' <summary>
    ''' These lists are filled in parallel by LoadGfx, so index i in one list belongs to the same
    ''' row in every other list; code indexes them all with the game list's Count.
    ''' </summary>
    Private m_GameBtnList As New List(Of SpriteClass)
    Private m_LevelBtnList As New List(Of SpriteClass)
    Private m_CapitalBtnList As New List(Of SpriteClass)
    Private m_MusicBtnList As New List(Of SpriteClass)
    Private m_EndMusicBtnList As New List(Of SpriteClass)
    Private m_HelpSpeechBtnList As New List(Of SpriteClass)
    Private m_MenuStopBtnList As New List(Of SpriteClass)
    Private m_GameStopBtnList As New List(Of SpriteClass)
    Private m_NextBtnList As New List(Of SpriteClass)
    Private m_StarBtnList As New List(Of SpriteClass)
    Private m_MascotBtnList As New List(Of SpriteClass)

    ''' <summary>
    ''' A single overlay image, reused by Paint to draw over every toggle button whose m_ID is 0.
    ''' </summary>
    Private m_OffTick As New SpriteClass

    Private m_InfoList As New List(Of String)

    ''' <summary>
    ''' Last pointer position seen by MouseMove, used to skip events that repeat the same location.
    ''' </summary>
    Private m_LastPoint As System.Drawing.Point

    ''' <summary>
    ''' Click sound opened in LoadSfx, played on every form click and closed in the Disposed
    ''' handler.
    ''' </summary>
    Private m_ClickSnd As New MMedia
    '-------------------------------------------------------------
    'End of Declarations

    Private Sub OptionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Covers the whole primary screen; SetupForm then lays everything out against this client
        ' area.
        Me.Bounds = Screen.PrimaryScreen.Bounds
        Me.SuspendLayout()
        InfoLabel.Text = GetLangString(MainStrings.INFOTEXT)
        ' The order matters: SetupForm reads sprite sizes and list counts, so the sprites must be
        ' loaded first, and ProfileToInterface writes into those same sprites.
        LoadGfx()
        LoadSfx()
        SetupForm()
        ProfileToInterface()
        Me.ResumeLayout()
    End Sub

    Private Sub OptionsForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Every close path (Escape, StopBtn, GameBtn_Click) goes through here, so each one saves
        ' the profile.
        InterfaceToProfile()
    End Sub

    Private Sub OptionsForm_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases each sprite and the off overlay, then closes the click sound opened in LoadSfx.
        CleanUpSpriteList(m_GameBtnList)
        CleanUpSpriteList(m_LevelBtnList)
        CleanUpSpriteList(m_CapitalBtnList)
        CleanUpSpriteList(m_MusicBtnList)
        CleanUpSpriteList(m_EndMusicBtnList)
        CleanUpSpriteList(m_HelpSpeechBtnList)
        CleanUpSpriteList(m_MenuStopBtnList)
        CleanUpSpriteList(m_GameStopBtnList)
        CleanUpSpriteList(m_NextBtnList)
        CleanUpSpriteList(m_StarBtnList)
        CleanUpSpriteList(m_MascotBtnList)
        m_OffTick.CleanUp()

        m_ClickSnd.CloseMedia()
    End Sub

    Private Sub LoadGfx()
        Dim myBtnTxt() As String = {"symbol", "xxx", "xxx", "xxx", "xxx", "xxx", _
                                    "xxx", "xxx", "xxx", "xxx", "xxx"}
        ' Runs NUM_OPT times, adding one entry to every list on each pass, so all eleven lists end
        ' with six entries.
        For i As Integer = 0 To NUM_OPT - 1
            Dim j As Integer = 0
            Dim myBtn As New SpriteClass
            ' Game pictures are numbered files part0 to part5, one per row; each one gets the
            ' first caption of myBtnTxt.
            myBtn.Load(AppPath() & "gfx\buttons\part" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            myBtn.m_TextData = myBtnTxt(j)
            m_GameBtnList.Add(myBtn)
            j += 1
            ' Each setting button gets its localized caption here; CheckIfUnder later shows it in
            ' InfoLabel on hover.
            LoadButtonList(m_LevelBtnList, "level", GetLangString(MainStrings.LEVEL))
            j += 1
            LoadButtonList(m_CapitalBtnList, "capital", GetLangString(MainStrings.UPPERCASE))
            j += 1
            LoadButtonList(m_MusicBtnList, "music", GetLangString(MainStrings.MUSICONOFF))
            j += 1
            LoadButtonList(m_EndMusicBtnList, "endmusic", GetLangString(MainStrings.ENDMUSICONOFF))
            j += 1
            LoadButtonList(m_HelpSpeechBtnList, "helpspeech", GetLangString(MainStrings.HELPSPEECHONOFF))
            j += 1
            LoadButtonList(m_MenuStopBtnList, "menustop", GetLangString(MainStrings.MENUSTOPONOFF))
            j += 1
            LoadButtonList(m_GameStopBtnList, "gamestop", GetLangString(MainStrings.GAMESTOPONOFF))
            j += 1
            LoadButtonList(m_NextBtnList, "menunext", GetLangString(MainStrings.NEXTBTNONOFF))
            j += 1
            LoadButtonList(m_StarBtnList, "star", GetLangString(MainStrings.STARONOFF))
            j += 1
            LoadButtonList(m_MascotBtnList, "mascot", GetLangString(MainStrings.MASCOTONOFF))
        Next
        ' Loaded once at the end; SetupForm sizes it to match the setting buttons.
        m_OffTick.Load(AppPath() & "gfx\buttons\off.png", g_WPerc, g_HPerc, Me)
    End Sub

    Private Sub LoadButtonList(ByRef aList As List(Of SpriteClass), _
                               ByVal aBtnName As String, ByVal aBtnTxt As String)
        Dim myBtn As New SpriteClass
        ' Loads an unlit image (name0) and then a lit image (name1), in that order to match the
        ' frame numbers 0 and 1 that CheckIfUnder passes to SetFrame.
        myBtn.Load(AppPath() & "gfx\buttons\" & aBtnName & "0.png", g_WPerc, g_HPerc, Me)
        myBtn.Load(AppPath() & "gfx\buttons\" & aBtnName & "1.png", g_WPerc, g_HPerc, Me)
        myBtn.m_TextData = aBtnTxt
        aList.Add(myBtn)

    End Sub

    Private Sub LoadSfx()
        m_ClickSnd.OpenMedia(AppPath() & "sfx\shared\click.wav")

    End Sub

    Private Sub SetupForm()
        ' Side buttons are squares of 7% of the client height; at 768 pixels high that is 53.76,
        ' which converts to 54.
        Dim mySize As New System.Drawing.Size(ClientRectangle.Height * 0.07, ClientRectangle.Height * 0.07)
        Dim myOffsetX As Integer = 30 * g_WPerc
        Dim myOffsetY As Integer
        Dim myX As Integer
        Dim myY As Integer
        Dim myW As Integer
        Dim myH As Integer
        StopBtn.Size = mySize
        ' The left column stacks Stop, Lock, Manual and Guide with a gap of 10 scaled pixels
        ' between them.
        StopBtn.Location = New Point(10 * g_WPerc, 10 * g_HPerc)
        LockBtn.Size = mySize
        LockBtn.Left = StopBtn.Left
        LockBtn.Top = StopBtn.Bottom + 10 * g_HPerc
        LockOffBtn.Size = mySize
        ' LockOffBtn sits exactly over LockBtn, so its visibility decides which of the two the
        ' user sees and clicks.
        LockOffBtn.Location = LockBtn.Location
        ManualBtn.Size = mySize
        ManualBtn.Left = LockBtn.Left
        ManualBtn.Top = LockBtn.Bottom + 10 * g_HPerc
        GuideBtn.Size = mySize
        GuideBtn.Left = StopBtn.Left
        GuideBtn.Top = ManualBtn.Bottom + 10 * g_HPerc
        CopyrightBtn.Size = mySize
        CopyrightBtn.Location = New Point(ClientRectangle.Width - CopyrightBtn.Width - 10 * g_WPerc, StopBtn.Top)
        'Game rows
        myH = (ClientRectangle.Height - StopBtn.Bottom - ProductLabel.Height) / (m_GameBtnList.Count - 1)
        ' Row height is the space between the Stop button and the product label split over Count-1
        ' = 5 drawn rows. With height 768, StopBtn.Bottom 64 and a label 20 high, that gives 684/5
        ' = 136.8, so 137. Column width is a eleventh of the width, 1024/11 = 93.
        myW = ClientRectangle.Width / 11
        m_LevelBtnList(0).SetWidth(myW, True)
        ' After the Level sprite is sized to the column width, the row height is capped at that
        ' sprite's height so rows are no taller than it.
        If m_LevelBtnList(0).m_Rect.Height < myH Then
            myH = m_LevelBtnList(0).m_Rect.Height
        End If
        For i As Integer = 0 To m_GameBtnList.Count - 1
            ' Game pictures fill the row less one pixel; setting buttons take half the row height
            ' so they can be centred vertically.
            m_GameBtnList(i).SetHeight(myH - 1, True)
            m_LevelBtnList(i).SetHeight(myH * 0.5, True)
            m_CapitalBtnList(i).SetHeight(myH * 0.5, True)
            m_MusicBtnList(i).SetHeight(myH * 0.5, True)
            m_EndMusicBtnList(i).SetHeight(myH * 0.5, True)
            m_HelpSpeechBtnList(i).SetHeight(myH * 0.5, True)
            m_MenuStopBtnList(i).SetHeight(myH * 0.5, True)
            m_GameStopBtnList(i).SetHeight(myH * 0.5, True)
            m_NextBtnList(i).SetHeight(myH * 0.5, True)
            m_StarBtnList(i).SetHeight(myH * 0.5, True)
            m_MascotBtnList(i).SetHeight(myH * 0.5, True)
        Next

        'Centering
        myX = ClientRectangle.Width * 0.5 - (m_GameBtnList(0).m_Rect.Width + 10 * myW * 0.5 + 9 * myOffsetX) * 0.5
        myY = StopBtn.Bottom
        'Skip GameBtn:s
        For i As Integer = 1 To m_GameBtnList.Count - 1
            m_GameBtnList(i).SetPos(myX, myY)

            ' Each row chains left to right: every button starts one offset past the previous
            ' one's right edge. All of them share the Level button's Y, which is centred on the
            ' row.
            m_LevelBtnList(i).SetPos(m_GameBtnList(i).m_Rect.Right + myOffsetX, myY + myH * 0.5 - m_LevelBtnList(i).m_Rect.Height * 0.5)
            ' Only Level and Capital draw text, so only they get a font size.
            m_LevelBtnList(i).SetTextFontSize(18 * g_HPerc)
            m_CapitalBtnList(i).SetPos(m_LevelBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_CapitalBtnList(i).SetTextFontSize(18 * g_HPerc)
            m_MusicBtnList(i).SetPos(m_CapitalBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_EndMusicBtnList(i).SetPos(m_MusicBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_HelpSpeechBtnList(i).SetPos(m_EndMusicBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_MenuStopBtnList(i).SetPos(m_HelpSpeechBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_GameStopBtnList(i).SetPos(m_MenuStopBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_NextBtnList(i).SetPos(m_GameStopBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_StarBtnList(i).SetPos(m_NextBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)
            m_MascotBtnList(i).SetPos(m_StarBtnList(i).m_Rect.Right + myOffsetX, m_LevelBtnList(i).m_Rect.Y)

            myY += myH
        Next
        ' Sized like the setting buttons so the overlay covers them when Paint draws it at their
        ' rectangles.
        m_OffTick.SetHeight(myH * 0.5, True)

        ' Bottom strip: product label at the left, developer label centred, version label at the
        ' right, all on one line.
        ProductLabel.Left = 5
        ProductLabel.Top = Me.ClientRectangle.Height - ProductLabel.Height - 5
        DevLabel.Left = ClientRectangle.Width * 0.5 - DevLabel.Width * 0.5
        DevLabel.Top = ProductLabel.Top
        VersionLabel.Left = ClientRectangle.Width - VersionLabel.Width - 5
        VersionLabel.Top = ProductLabel.Top
        InfoLabel.Font = New Drawing.Font(g_DefFont, 24 * g_WPerc, FontStyle.Regular)
        ' InfoLabel is centred on the StopBtn row and across the width; hover handlers re-centre
        ' it after each text change.
        InfoLabel.Top = StopBtn.Top + StopBtn.Height * 0.5 - InfoLabel.Height * 0.5
        InfoLabel.Left = ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5
    End Sub

    Private Sub ProfileToInterface()
        For i As Integer = 0 To m_GameBtnList.Count - 1
            ' Copies every profile slot, index 0 included, even though row 0 is never shown;
            ' InterfaceToProfile writes row 0 back unchanged.
            m_LevelBtnList(i).m_ID = g_Profile.m_Level(i)
            m_LevelBtnList(i).SetText((g_Profile.m_Level(i) + 1).ToString, True)
            ' Levels 0 to 2 show as 1 to 3, and level 3 or above shows as "*"; for example level 1
            ' shows "2".
            If g_Profile.m_Level(i) >= 3 Then
                m_LevelBtnList(i).SetText("*", True)
            End If
            m_CapitalBtnList(i).m_ID = g_Profile.m_Capital(i)
            m_CapitalBtnList(i).SetText("abc", True)
            ' Any nonzero capital value shows "ABC", and 0 shows "abc".
            If g_Profile.m_Capital(i) <> 0 Then
                m_CapitalBtnList(i).SetText("ABC", True)
            End If
            m_MusicBtnList(i).m_ID = g_Profile.m_Music(i)
            m_EndMusicBtnList(i).m_ID = g_Profile.m_EndMusic(i)
            m_HelpSpeechBtnList(i).m_ID = g_Profile.m_HelpSpeech(i)
            m_MenuStopBtnList(i).m_ID = g_Profile.m_MenuStopBtn(i)
            m_GameStopBtnList(i).m_ID = g_Profile.m_GameStopBtn(i)
            m_NextBtnList(i).m_ID = g_Profile.m_NextBtn(i)
            m_StarBtnList(i).m_ID = g_Profile.m_Star(i)
            m_MascotBtnList(i).m_ID = g_Profile.m_Mascot(i)
        Next

        ' Menu-stop slot 0 drives the lock display: 1 shows LockOffBtn over LockBtn, and any other
        ' value shows LockBtn.
        If g_Profile.m_MenuStopBtn(0) = 1 Then
            LockOffBtn.Visible = True
        Else
            LockOffBtn.Visible = False
        End If

        ' Forces a repaint so the loaded states and texts appear right away.
        Me.Refresh()
    End Sub

    Private Sub InterfaceToProfile()
        For i As Integer = 0 To m_GameBtnList.Count - 1
            g_Profile.m_Level(i) = m_LevelBtnList(i).m_ID
            g_Profile.m_Capital(i) = m_CapitalBtnList(i).m_ID
            g_Profile.m_Music(i) = m_MusicBtnList(i).m_ID
            g_Profile.m_EndMusic(i) = m_EndMusicBtnList(i).m_ID
            g_Profile.m_HelpSpeech(i) = m_HelpSpeechBtnList(i).m_ID
            g_Profile.m_MenuStopBtn(i) = m_MenuStopBtnList(i).m_ID
            g_Profile.m_GameStopBtn(i) = m_GameStopBtnList(i).m_ID
            g_Profile.m_NextBtn(i) = m_NextBtnList(i).m_ID
            g_Profile.m_Star(i) = m_StarBtnList(i).m_ID
            g_Profile.m_Mascot(i) = m_MascotBtnList(i).m_ID
        Next

        ' This runs after the loop, so the lock button's visibility replaces whatever row 0's
        ' sprite held for menu-stop slot 0.
        If LockOffBtn.Visible Then
            g_Profile.m_MenuStopBtn(0) = 1
        Else
            g_Profile.m_MenuStopBtn(0) = 0
        End If

        ' Writes the profile to its own path on every close, whether or not anything changed.
        g_Profile.Save(g_Profile.m_Path)
    End Sub

    Private Sub MainMenuForm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub StopBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.Click
        Me.Close()
    End Sub

    Private Sub StopBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.MouseEnter
        StopBtn.BackgroundImage.Dispose()
        ' The old image is disposed before it is replaced so its bitmap is released; hovering
        ' shows the lit "1" image.
        StopBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\gamestop1.png"))
        ' The text changes before InfoLabel is re-centred, so the new width is used.
        InfoLabel.Text = GetLangString(MainStrings.SAVEANDEXIT)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5
    End Sub

    Private Sub StopBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.MouseLeave
        StopBtn.BackgroundImage.Dispose()
        ' Restores the unlit "0" image. InfoLabel keeps its text until the next MouseMove over the
        ' form resets it.
        StopBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\gamestop0.png"))

    End Sub

    Private Sub LockBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockBtn.Click
        ' Shows LockOffBtn on top; on close InterfaceToProfile saves slot 0 from that visibility.
        g_Profile.m_MenuStopBtn(0) = 0
        LockOffBtn.Visible = True

    End Sub

    Private Sub LockOffBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockOffBtn.Click
        ' Hides LockOffBtn so LockBtn shows again; the saved value again follows this visibility.
        g_Profile.m_MenuStopBtn(0) = 1
        LockOffBtn.Visible = False
    End Sub

    Private Sub LockOffBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockOffBtn.MouseEnter
        InfoLabel.Text = GetLangString(MainStrings.LOCKBUTTONS)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5

    End Sub

    Private Sub LockBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockBtn.MouseEnter
        LockBtn.BackgroundImage.Dispose()
        LockBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\lock1.png"))
        InfoLabel.Text = GetLangString(MainStrings.LOCKBUTTONS)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5

    End Sub

    Private Sub LockBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LockBtn.MouseLeave
        LockBtn.BackgroundImage.Dispose()
        LockBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\lock0.png"))

    End Sub

    Private Sub ManualBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualBtn.Click
        Try
            ' Opens a language-prefixed PDF with the shell; any exception is ignored, so a missing
            ' file or viewer leaves the form unchanged.
            Process.Start(AppPath() & "manual\" & g_Lang & "manual.pdf")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ManualBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualBtn.MouseEnter
        ManualBtn.BackgroundImage.Dispose()
        ManualBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\manual1.png"))
        InfoLabel.Text = GetLangString(MainStrings.MANUAL)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5

    End Sub

    Private Sub ManualBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualBtn.MouseLeave
        ManualBtn.BackgroundImage.Dispose()
        ManualBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\manual0.png"))

    End Sub

    Private Sub GuideBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GuideBtn.Click
        Try
            ' Same as ManualBtn_Click, but for the guide PDF.
            Process.Start(AppPath() & "manual\" & g_Lang & "guide.pdf")
        Catch ex As Exception
        End Try

    End Sub

    Private Sub GuideBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GuideBtn.MouseEnter
        GuideBtn.BackgroundImage.Dispose()
        GuideBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\guide1.png"))
        InfoLabel.Text = GetLangString(MainStrings.GUIDE)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5
    End Sub

    Private Sub GuideBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GuideBtn.MouseLeave
        GuideBtn.BackgroundImage.Dispose()
        GuideBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\guide0.png"))

    End Sub


    Private Sub GameBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myBtn As Button = CType(sender, Button)
        ' Tag must convert to an integer; closing then saves settings through FormClosing.
        m_MenuId = CInt(myBtn.Tag)
        Me.Close()
    End Sub

    Private Sub CopyrightBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyrightBtn.Click
        ' Shows the about form modally, then disposes it, so the next access gets a fresh default
        ' instance.
        AboutForm.ShowDialog(Me)
        AboutForm.Dispose()
    End Sub

    Private Sub CopyrightBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyrightBtn.MouseEnter
        InfoLabel.Text = GetLangString(MainStrings.ABOUT)
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5
    End Sub

    Private Sub OptionsForm_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Hit-tests rows 1 to 5 only. Each button under the point changes state, so overlapping
        ' hits would all change.
        For k As Integer = 1 To m_GameBtnList.Count - 1
            If m_LevelBtnList(k).IsUnder(e.X, e.Y, False) Then
                ' Level cycles 0,1,2,3,0. From 2 a click gives 3, whose "4" text is then replaced
                ' by "*"; from 3 it wraps to 0 and shows "1".
                m_LevelBtnList(k).m_ID += 1
                If m_LevelBtnList(k).m_ID > 3 Then
                    m_LevelBtnList(k).m_ID = 0
                End If
                m_LevelBtnList(k).SetText((m_LevelBtnList(k).m_ID + 1).ToString, True)
                If m_LevelBtnList(k).m_ID >= 3 Then
                    m_LevelBtnList(k).SetText("*", True)
                End If
            End If
            If m_CapitalBtnList(k).IsUnder(e.X, e.Y, False) Then
                ' Xor 1 flips 0 and 1; the text shows "ABC" only when the result is exactly 1.
                m_CapitalBtnList(k).m_ID = m_CapitalBtnList(k).m_ID Xor 1
                m_CapitalBtnList(k).SetText("abc", True)
                If m_CapitalBtnList(k).m_ID = 1 Then
                    m_CapitalBtnList(k).SetText("ABC", True)
                End If
            End If
            If m_MusicBtnList(k).IsUnder(e.X, e.Y, False) Then
                ' The remaining toggles flip between 0 and 1 the same way; Paint marks 0 with the
                ' off overlay.
                m_MusicBtnList(k).m_ID = m_MusicBtnList(k).m_ID Xor 1
            End If
            If m_EndMusicBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_EndMusicBtnList(k).m_ID = m_EndMusicBtnList(k).m_ID Xor 1
            End If
            If m_HelpSpeechBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_HelpSpeechBtnList(k).m_ID = m_HelpSpeechBtnList(k).m_ID Xor 1
            End If
            If m_MenuStopBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_MenuStopBtnList(k).m_ID = m_MenuStopBtnList(k).m_ID Xor 1
            End If
            If m_GameStopBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_GameStopBtnList(k).m_ID = m_GameStopBtnList(k).m_ID Xor 1
            End If
            If m_NextBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_NextBtnList(k).m_ID = m_NextBtnList(k).m_ID Xor 1
            End If
            If m_StarBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_StarBtnList(k).m_ID = m_StarBtnList(k).m_ID Xor 1
            End If
            If m_MascotBtnList(k).IsUnder(e.X, e.Y, False) Then
                m_MascotBtnList(k).m_ID = m_MascotBtnList(k).m_ID Xor 1
            End If
        Next
        ' The click sound plays for any click on the form, even one that hits no button.
        m_ClickSnd.PlayMedia(False, False)
        Me.Refresh()
    End Sub

    Private Sub OptionsForm_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Stops here when the location has not changed, so the label and cursor are not reset for
        ' nothing.
        If m_LastPoint = e.Location Then
            Return
        End If
        m_LastPoint = e.Location
        ' Resets the cursor and caption first; CheckIfUnder brings back the hand and the button's
        ' text only when the pointer is over a button, and the last button hit wins.
        Me.Cursor = Cursors.Default
        InfoLabel.Text = GetLangString(MainStrings.INFOTEXT)
        For k As Integer = 1 To m_GameBtnList.Count - 1
            CheckIfUnder(m_LevelBtnList(k), e.X, e.Y)
            CheckIfUnder(m_CapitalBtnList(k), e.X, e.Y)
            CheckIfUnder(m_MusicBtnList(k), e.X, e.Y)
            CheckIfUnder(m_EndMusicBtnList(k), e.X, e.Y)
            CheckIfUnder(m_HelpSpeechBtnList(k), e.X, e.Y)
            CheckIfUnder(m_MenuStopBtnList(k), e.X, e.Y)
            CheckIfUnder(m_GameStopBtnList(k), e.X, e.Y)
            CheckIfUnder(m_NextBtnList(k), e.X, e.Y)
            CheckIfUnder(m_StarBtnList(k), e.X, e.Y)
            CheckIfUnder(m_MascotBtnList(k), e.X, e.Y)
        Next
        ' Re-centred after the text may have changed width.
        InfoLabel.Left = Me.ClientRectangle.Width * 0.5 - InfoLabel.Width * 0.5
    End Sub

    Public Sub CheckIfUnder(ByRef aBtn As SpriteClass, ByVal anX As Integer, ByVal anY As Integer)
        ' Every checked button first drops back to frame 0, so a button the pointer has left loses
        ' its highlight.
        aBtn.SetFrame(0, True)
        If aBtn.IsUnder(anX, anY, False) = True Then
            aBtn.SetFrame(1, True)
            Me.Cursor = Cursors.Hand
            InfoLabel.Text = aBtn.m_TextData
        End If
    End Sub


    Private Sub OptionsForm_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Starts at 1, so row 0 is never drawn. Each button is drawn first and the off overlay on
        ' top of it, which makes the overlay visible.
        For k As Integer = 1 To m_GameBtnList.Count - 1
            m_GameBtnList(k).Draw(e.Graphics, False)
            m_LevelBtnList(k).Draw(e.Graphics, False)
            ' Only Level and Capital draw their text over the image.
            m_LevelBtnList(k).DrawString(e.Graphics, False)
            m_CapitalBtnList(k).Draw(e.Graphics, False)
            m_CapitalBtnList(k).DrawString(e.Graphics, False)
            m_MusicBtnList(k).Draw(e.Graphics, False)
            If m_MusicBtnList(k).m_ID = 0 Then
                ' A toggle at 0 gets the off overlay in its own rectangle; at 1 it is drawn plain.
                m_OffTick.DrawAt(e.Graphics, m_MusicBtnList(k).m_Rect)
            End If
            m_EndMusicBtnList(k).Draw(e.Graphics, False)
            If m_EndMusicBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_EndMusicBtnList(k).m_Rect)
            End If
            m_HelpSpeechBtnList(k).Draw(e.Graphics, False)
            If m_HelpSpeechBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_HelpSpeechBtnList(k).m_Rect)
            End If
            m_MenuStopBtnList(k).Draw(e.Graphics, False)
            If m_MenuStopBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_MenuStopBtnList(k).m_Rect)
            End If
            m_GameStopBtnList(k).Draw(e.Graphics, False)
            If m_GameStopBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_GameStopBtnList(k).m_Rect)
            End If
            m_NextBtnList(k).Draw(e.Graphics, False)
            If m_NextBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_NextBtnList(k).m_Rect)
            End If
            m_StarBtnList(k).Draw(e.Graphics, False)
            If m_StarBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_StarBtnList(k).m_Rect)
            End If
            m_MascotBtnList(k).Draw(e.Graphics, False)
            ' Mascot follows the same rule: the overlay is drawn only when m_ID is 0.
            If m_MascotBtnList(k).m_ID = 0 Then
                m_OffTick.DrawAt(e.Graphics, m_MascotBtnList(k).m_Rect)
            End If
        Next

    End Sub

End Class
