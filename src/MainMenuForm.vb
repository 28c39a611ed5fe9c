''' <summary>
''' A full-screen main menu that draws a scaled background and four clickable animal sprites, places
''' a toolbar and a grid of game buttons, and closes once a choice is made. Load runs LoadGfx,
''' LoadSfx and then SetupForm. SetupForm has to come after LoadGfx because it reads the
''' background's centred rectangle to place the sprites. Paint draws the background and then the
''' sprites, and MouseClick hit-tests the same sprites. g_Profile decides toolbar visibility and
''' whether the intro music plays, and the music buttons write their change back to the profile
''' file.
''' </summary>
Public Class MainMenuForm

    Private Const NUM_MIX As Integer = 6
    ''' <summary>
    ''' Stays -1 when the form closes through Escape, StopBtn or any other way. Only a game button
    ''' sets it, from that button's Tag, just before closing.
    ''' </summary>
    Public m_MenuId As Integer = -1

    ''' <summary>
    ''' Filled in SetupForm, where list order sets grid position: the first three buttons go in the
    ''' top row and the rest in the second.
    ''' </summary>
    Private m_GameBtnList As New List(Of Button)
    Private m_Background As New SpriteClass
    Private m_OwlAnim As New SpriteClass
    Private m_PenguinAnim As New SpriteClass
    Private m_PandaAnim As New SpriteClass
    Private m_TeddyAnim As New SpriteClass
    'Sfx
    Private m_IntroMusic As New MMedia

    Private Sub MainMenuForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set taskbar
        Me.Icon = My.Resources.icon
        ' The form covers the whole primary screen, so every layout figure in SetupForm is a share
        ' of that screen's client size.
        Me.Bounds = Screen.PrimaryScreen.Bounds
        '
        Me.SuspendLayout()
        '
        LoadGfx()
        LoadSfx()
        '
        SetupForm()
        '
        Me.ResumeLayout()
        '
        ' Opened whatever the setting, so the music-off button can play it later.
        m_IntroMusic.OpenMedia(AppPath() & "sfx\menu\mainintro.wav")
        ' A value of 1 means music on. Otherwise MusicOffBtn is shown; it sits exactly over
        ' MusicBtn, so only one of the two is visible.
        If g_Profile.m_Music(0) = 1 Then
            m_IntroMusic.PlayMedia(False, False)
            '
            MusicOffBtn.Visible = False
        Else
            MusicOffBtn.Visible = True
        End If
        'Show title pic
        HideTitleTimer.Start()
    End Sub

    Private Sub MainMenuForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases the audio opened in Load and each sprite's resources when the form goes away.
        m_IntroMusic.CloseMedia()
        '
        m_Background.CleanUp()
        m_OwlAnim.CleanUp()
        m_PenguinAnim.CleanUp()
        m_PandaAnim.CleanUp()
        m_TeddyAnim.CleanUp()
    End Sub

    Private Sub LoadGfx()
        ' The background is scaled by the global width and height factors and then centred. Its
        ' resulting X offset is reused by SetupForm to place the sprites.
        m_Background.Load(AppPath() & "gfx\menu\mainmenu.png", g_WPerc, g_HPerc, Me)
        m_Background.CenterRect(Me.ClientRectangle)
        ' The title image is picked per language by prefixing g_Lang to the file name.
        TitlePic.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\menu\" & g_Lang & "title.png"))

        m_OwlAnim.LoadFiles(AppPath() & "gfx\menu\", "owlanim*.png", Me, 250)
        m_PenguinAnim.LoadFiles(AppPath() & "gfx\menu\", "penguinanim*.png", Me, 250)
        m_PandaAnim.LoadFiles(AppPath() & "gfx\menu\", "pandaanim*.png", Me, 250)
        m_TeddyAnim.LoadFiles(AppPath() & "gfx\menu\", "teddyanim*.png", Me, 250)
    End Sub

    Private Sub LoadSfx()
        m_OwlAnim.LoadSound(AppPath() & "sfx\menu\owl.wav")
        m_PenguinAnim.LoadSound(AppPath() & "sfx\menu\penguin.wav")
        m_PandaAnim.LoadSound(AppPath() & "sfx\menu\panda.wav")
        m_TeddyAnim.LoadSound(AppPath() & "sfx\menu\teddy.wav")
    End Sub

    Private Sub SetupForm()
        ' Both sides scale by g_HPerc only, so the buttons stay square; for example, g_HPerc 1.5
        ' gives 120x120.
        Dim bsize As Size = New Size(80 * g_HPerc, 80 * g_HPerc)
        'At top
        StopBtn.Size = bsize
        StopBtn.Location = New Point(10 * g_WPerc, 10 * g_HPerc)
        ' StopBtn, SettingsBtn, ProfileBtn and MusicBtn all follow the single profile flag
        ' m_MenuStopBtn(0), and ShowOptionsForm re-applies it.
        StopBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        '
        SettingsBtn.Size = bsize
        SettingsBtn.Location = New Point(StopBtn.Right + 30 * g_WPerc, StopBtn.Top)
        SettingsBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        '
        ProfileBtn.Size = bsize
        ProfileBtn.Location = New Point(SettingsBtn.Right + 30 * g_WPerc, StopBtn.Top)
        ProfileBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        '
        MusicBtn.Size = bsize
        ' Right-aligned with a 10-unit scaled margin, on the same top line as StopBtn.
        MusicBtn.Location = New Point(Me.ClientRectangle.Width - MusicBtn.Width - 10 * g_WPerc, StopBtn.Top)
        MusicBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        '
        MusicOffBtn.Size = bsize
        MusicOffBtn.Location = MusicBtn.Location
        '
        m_GameBtnList.Add(TeddyMixBtn)
        m_GameBtnList.Add(PussleMixBtn)
        m_GameBtnList.Add(NumberMixBtn)
        m_GameBtnList.Add(LetterMixBtn)
        m_GameBtnList.Add(WordMixBtn)
        For Each b In m_GameBtnList
            b.Size = New Size(180 * g_HPerc, 180 * g_HPerc)
        Next
        '
        Dim w As Integer = 3 * TeddyMixBtn.Width + 2 * TeddyMixBtn.Width * 0.25
        'Upp
        Dim x As Integer = (Me.ClientRectangle.Width - w) / 2
        Dim y As Integer = Me.ClientRectangle.Height * 0.18
        Dim c As Integer = 0
        ' Each step moves right by 1.25 widths, giving 645, 870 and 1095 for 180-pixel buttons.
        ' After the third button the second row starts half a button further right (735, then 960)
        ' and 1.15 heights lower. c is never reset, so any buttons after the fifth would carry on
        ' along the second row.
        For Each b In m_GameBtnList
            b.Location = New Point(x, y)
            '
            x += b.Width * 1.25
            c += 1
            If c = 3 Then
                x = (Me.ClientRectangle.Width - w) / 2 + b.Width * 0.5
                y += b.Height * 1.15
            End If
        Next
        '
        m_OwlAnim.SetPos(179 * g_HPerc + m_Background.m_Rect.X, 466 * g_HPerc)
        m_PenguinAnim.SetPos(490 * g_HPerc + m_Background.m_Rect.X, 570 * g_HPerc)
        m_PandaAnim.SetPos(934 * g_HPerc + m_Background.m_Rect.X, 551 * g_HPerc)
        m_TeddyAnim.SetPos(1186 * g_HPerc + m_Background.m_Rect.X, 478 * g_HPerc)
        '
        TitlePic.Width = Me.ClientRectangle.Width * 0.3
        TitlePic.Height = TitlePic.Width * 0.25
        TitlePic.Left = Me.ClientRectangle.Width * 0.5 - TitlePic.Width * 0.5
        TitlePic.Top = Me.ClientRectangle.Height * 0.05
        '
        ProductLabel.Left = 5
        ' The three footer labels share this bottom line: product at the left, DevLabel centred
        ' and version right-aligned.
        ProductLabel.Top = Me.ClientRectangle.Height - ProductLabel.Height - 5
        ProductLabel.Text = g_Title
        '
        DevLabel.Left = Me.ClientRectangle.Width * 0.5 - DevLabel.Width * 0.5
        DevLabel.Top = ProductLabel.Top
        '
        VersionLabel.Left = Me.ClientRectangle.Width - VersionLabel.Width - 5
        VersionLabel.Top = ProductLabel.Top
    End Sub

    Private Sub ShowOptionsForm()
        ' Disposing the default instance after the modal dialog means the next access creates a
        ' fresh form. The visibility lines below then pick up any change to m_MenuStopBtn made in
        ' the dialog.
        OptionsForm.ShowDialog(Me)
        OptionsForm.Dispose()
        'Refresh
        StopBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        SettingsBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        ProfileBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
        MusicBtn.Visible = (g_Profile.m_MenuStopBtn(0) <> 0)
    End Sub

    Private Sub MainMenuForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim animtime As Integer = 400
        '
        If m_OwlAnim.IsUnder(e.X, e.Y, False) Then
            m_OwlAnim.StartAnim(animtime, Me)
            m_OwlAnim.PlaySound()
        End If
        If m_PenguinAnim.IsUnder(e.X, e.Y, False) Then
            m_PenguinAnim.StartAnim(animtime, Me)
            m_PenguinAnim.PlaySound()
        End If
        If m_PandaAnim.IsUnder(e.X, e.Y, False) Then
            m_PandaAnim.StartAnim(animtime, Me)
            m_PandaAnim.PlaySound()
        End If
        If m_TeddyAnim.IsUnder(e.X, e.Y, False) Then
            m_TeddyAnim.StartAnim(animtime, Me)
            m_TeddyAnim.PlaySound()
        End If

    End Sub

    Private Sub MainMenuForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Closing here leaves m_MenuId at -1.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
        '
        If e.KeyCode = Keys.F1 Then
            ShowOptionsForm()
        End If
    End Sub

#Region "Toolbar"
    Private Sub StopBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.Click
        Me.Close()
    End Sub

    Private Sub StopBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.MouseEnter
        ' Disposes the current image before swapping in the hover version (suffix 1); MouseLeave
        ' restores suffix 0. A BackgroundImage must already be assigned.
        StopBtn.BackgroundImage.Dispose()
        StopBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\stop1.png"))
    End Sub

    Private Sub StopBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.MouseLeave
        StopBtn.BackgroundImage.Dispose()
        StopBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\stop0.png"))
    End Sub

    '
    Private Sub SettingsBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsBtn.Click
        ShowOptionsForm()
    End Sub

    Private Sub SettingsBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsBtn.MouseEnter
        SettingsBtn.BackgroundImage.Dispose()
        SettingsBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\settings1.png"))
    End Sub

    Private Sub SettingsBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsBtn.MouseLeave
        SettingsBtn.BackgroundImage.Dispose()
        SettingsBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\settings0.png"))
    End Sub

    '
    Private Sub ProfileBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileBtn.Click
        ' Same show-then-dispose pattern as the options dialog, but nothing on this form is
        ' refreshed afterwards.
        ProfileForm.ShowDialog(Me)
        ProfileForm.Dispose()
    End Sub

    Private Sub ProfileBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileBtn.MouseEnter
        ProfileBtn.BackgroundImage.Dispose()
        ProfileBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\profile1.png"))
    End Sub

    Private Sub ProfileBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProfileBtn.MouseLeave
        ProfileBtn.BackgroundImage.Dispose()
        ProfileBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\profile0.png"))
    End Sub

    '
    Private Sub MusicBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MusicBtn.Click
        ' Turning music off stops playback, lets MusicOffBtn cover MusicBtn, and saves the profile
        ' so the choice holds next time.
        g_Profile.m_Music(0) = 0
        m_IntroMusic.StopMedia()
        '
        MusicOffBtn.Visible = True
        '
        g_Profile.Save(g_Profile.m_Path)
    End Sub

    Private Sub MusicOffBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MusicOffBtn.Click
        g_Profile.m_Music(0) = 1
        ' Playback works here even if music was off at start, because Load opens the media
        ' whatever the setting.
        m_IntroMusic.PlayMedia(False, False)
        '
        MusicOffBtn.Visible = False
        '
        g_Profile.Save(g_Profile.m_Path)
    End Sub

    Private Sub MusicBtn_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MusicBtn.MouseEnter
        MusicBtn.BackgroundImage.Dispose()
        MusicBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\music1.png"))
    End Sub

    Private Sub MusicBtn_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MusicBtn.MouseLeave
        MusicBtn.BackgroundImage.Dispose()
        MusicBtn.BackgroundImage = Bitmap.FromFile(FilePath(AppPath() & "gfx\buttons\music0.png"))
    End Sub
#End Region

    Private Sub GameBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TeddyMixBtn.Click, PussleMixBtn.Click, NumberMixBtn.Click, LetterMixBtn.Click, WordMixBtn.Click
        ' Tag is converted to Integer, so each game button's Tag must hold a number; that number
        ' becomes m_MenuId.
        Dim gamebtn As Button = sender
        m_MenuId = gamebtn.Tag
        Me.Close()
    End Sub

    Private Sub HideTitleTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles HideTitleTimer.Tick
        ' Stopping first makes the timer fire only once.
        HideTitleTimer.Stop()
        TitlePic.Visible = False
    End Sub

    Private Sub MainMenuForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' The background is drawn first so the sprites appear on top of it.
        m_Background.Draw(e.Graphics, False)
        m_OwlAnim.Draw(e.Graphics, False)
        m_PenguinAnim.Draw(e.Graphics, False)
        m_PandaAnim.Draw(e.Graphics, False)
        m_TeddyAnim.Draw(e.Graphics, False)
    End Sub
End Class
