<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainMenuForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainMenuForm))
        Me.StopBtn = New System.Windows.Forms.Button()
        Me.TeddyMixBtn = New System.Windows.Forms.Button()
        Me.NumberMixBtn = New System.Windows.Forms.Button()
        Me.LetterMixBtn = New System.Windows.Forms.Button()
        Me.PussleMixBtn = New System.Windows.Forms.Button()
        Me.WordMixBtn = New System.Windows.Forms.Button()
        Me.SettingsBtn = New System.Windows.Forms.Button()
        Me.ProductLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.DevLabel = New System.Windows.Forms.Label()
        Me.ProfileBtn = New System.Windows.Forms.Button()
        Me.MusicBtn = New System.Windows.Forms.Button()
        Me.MusicOffBtn = New System.Windows.Forms.Button()
        Me.TitlePic = New System.Windows.Forms.PictureBox()
        Me.HideTitleTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.TitlePic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StopBtn
        '
        Me.StopBtn.BackColor = System.Drawing.Color.Transparent
        Me.StopBtn.BackgroundImage = CType(resources.GetObject("StopBtn.BackgroundImage"), System.Drawing.Image)
        Me.StopBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.StopBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopBtn.FlatAppearance.BorderSize = 0
        Me.StopBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.StopBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.StopBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.StopBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.StopBtn.Location = New System.Drawing.Point(12, 12)
        Me.StopBtn.Name = "StopBtn"
        Me.StopBtn.Size = New System.Drawing.Size(80, 80)
        Me.StopBtn.TabIndex = 0
        Me.StopBtn.UseVisualStyleBackColor = False
        '
        'TeddyMixBtn
        '
        Me.TeddyMixBtn.BackColor = System.Drawing.Color.Transparent
        Me.TeddyMixBtn.BackgroundImage = CType(resources.GetObject("TeddyMixBtn.BackgroundImage"), System.Drawing.Image)
        Me.TeddyMixBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.TeddyMixBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.TeddyMixBtn.FlatAppearance.BorderSize = 0
        Me.TeddyMixBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.TeddyMixBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.TeddyMixBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.TeddyMixBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.TeddyMixBtn.Location = New System.Drawing.Point(322, 137)
        Me.TeddyMixBtn.Name = "TeddyMixBtn"
        Me.TeddyMixBtn.Size = New System.Drawing.Size(80, 80)
        Me.TeddyMixBtn.TabIndex = 1
        Me.TeddyMixBtn.Tag = "0"
        Me.TeddyMixBtn.UseVisualStyleBackColor = False
        '
        'NumberMixBtn
        '
        Me.NumberMixBtn.BackColor = System.Drawing.Color.Transparent
        Me.NumberMixBtn.BackgroundImage = CType(resources.GetObject("NumberMixBtn.BackgroundImage"), System.Drawing.Image)
        Me.NumberMixBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.NumberMixBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.NumberMixBtn.FlatAppearance.BorderSize = 0
        Me.NumberMixBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.NumberMixBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.NumberMixBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.NumberMixBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.NumberMixBtn.Location = New System.Drawing.Point(494, 137)
        Me.NumberMixBtn.Name = "NumberMixBtn"
        Me.NumberMixBtn.Size = New System.Drawing.Size(80, 80)
        Me.NumberMixBtn.TabIndex = 2
        Me.NumberMixBtn.Tag = "2"
        Me.NumberMixBtn.UseVisualStyleBackColor = False
        '
        'LetterMixBtn
        '
        Me.LetterMixBtn.BackColor = System.Drawing.Color.Transparent
        Me.LetterMixBtn.BackgroundImage = CType(resources.GetObject("LetterMixBtn.BackgroundImage"), System.Drawing.Image)
        Me.LetterMixBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.LetterMixBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LetterMixBtn.FlatAppearance.BorderSize = 0
        Me.LetterMixBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.LetterMixBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.LetterMixBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.LetterMixBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LetterMixBtn.Location = New System.Drawing.Point(369, 223)
        Me.LetterMixBtn.Name = "LetterMixBtn"
        Me.LetterMixBtn.Size = New System.Drawing.Size(80, 80)
        Me.LetterMixBtn.TabIndex = 3
        Me.LetterMixBtn.Tag = "3"
        Me.LetterMixBtn.UseVisualStyleBackColor = False
        '
        'PussleMixBtn
        '
        Me.PussleMixBtn.BackColor = System.Drawing.Color.Transparent
        Me.PussleMixBtn.BackgroundImage = CType(resources.GetObject("PussleMixBtn.BackgroundImage"), System.Drawing.Image)
        Me.PussleMixBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PussleMixBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PussleMixBtn.FlatAppearance.BorderSize = 0
        Me.PussleMixBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.PussleMixBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.PussleMixBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.PussleMixBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PussleMixBtn.Location = New System.Drawing.Point(408, 137)
        Me.PussleMixBtn.Name = "PussleMixBtn"
        Me.PussleMixBtn.Size = New System.Drawing.Size(80, 80)
        Me.PussleMixBtn.TabIndex = 4
        Me.PussleMixBtn.Tag = "1"
        Me.PussleMixBtn.UseVisualStyleBackColor = False
        '
        'WordMixBtn
        '
        Me.WordMixBtn.BackColor = System.Drawing.Color.Transparent
        Me.WordMixBtn.BackgroundImage = CType(resources.GetObject("WordMixBtn.BackgroundImage"), System.Drawing.Image)
        Me.WordMixBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.WordMixBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WordMixBtn.FlatAppearance.BorderSize = 0
        Me.WordMixBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.WordMixBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.WordMixBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.WordMixBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.WordMixBtn.Location = New System.Drawing.Point(455, 223)
        Me.WordMixBtn.Name = "WordMixBtn"
        Me.WordMixBtn.Size = New System.Drawing.Size(80, 80)
        Me.WordMixBtn.TabIndex = 5
        Me.WordMixBtn.Tag = "4"
        Me.WordMixBtn.UseVisualStyleBackColor = False
        '
        'SettingsBtn
        '
        Me.SettingsBtn.BackColor = System.Drawing.Color.Transparent
        Me.SettingsBtn.BackgroundImage = CType(resources.GetObject("SettingsBtn.BackgroundImage"), System.Drawing.Image)
        Me.SettingsBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.SettingsBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.SettingsBtn.FlatAppearance.BorderSize = 0
        Me.SettingsBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.SettingsBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.SettingsBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.SettingsBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SettingsBtn.Location = New System.Drawing.Point(95, 12)
        Me.SettingsBtn.Name = "SettingsBtn"
        Me.SettingsBtn.Size = New System.Drawing.Size(80, 80)
        Me.SettingsBtn.TabIndex = 6
        Me.SettingsBtn.UseVisualStyleBackColor = False
        '
        'ProductLabel
        '
        Me.ProductLabel.AutoSize = True
        Me.ProductLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ProductLabel.Location = New System.Drawing.Point(15, 601)
        Me.ProductLabel.Name = "ProductLabel"
        Me.ProductLabel.Size = New System.Drawing.Size(189, 33)
        Me.ProductLabel.TabIndex = 7
        Me.ProductLabel.Text = "Förskoleavtalet"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VersionLabel.Location = New System.Drawing.Point(838, 601)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(139, 33)
        Me.VersionLabel.TabIndex = 9
        Me.VersionLabel.Text = "Version 1.0"
        '
        'DevLabel
        '
        Me.DevLabel.AutoSize = True
        Me.DevLabel.BackColor = System.Drawing.Color.Transparent
        Me.DevLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DevLabel.Location = New System.Drawing.Point(283, 601)
        Me.DevLabel.Name = "DevLabel"
        Me.DevLabel.Size = New System.Drawing.Size(480, 33)
        Me.DevLabel.TabIndex = 14
        Me.DevLabel.Text = "© 2012 Example Learning AB && Sample Games AB"
        '
        'ProfileBtn
        '
        Me.ProfileBtn.BackColor = System.Drawing.Color.Transparent
        Me.ProfileBtn.BackgroundImage = CType(resources.GetObject("ProfileBtn.BackgroundImage"), System.Drawing.Image)
        Me.ProfileBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ProfileBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ProfileBtn.FlatAppearance.BorderSize = 0
        Me.ProfileBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.ProfileBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.ProfileBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ProfileBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ProfileBtn.Location = New System.Drawing.Point(181, 12)
        Me.ProfileBtn.Name = "ProfileBtn"
        Me.ProfileBtn.Size = New System.Drawing.Size(80, 80)
        Me.ProfileBtn.TabIndex = 15
        Me.ProfileBtn.UseVisualStyleBackColor = False
        '
        'MusicBtn
        '
        Me.MusicBtn.BackColor = System.Drawing.Color.Transparent
        Me.MusicBtn.BackgroundImage = CType(resources.GetObject("MusicBtn.BackgroundImage"), System.Drawing.Image)
        Me.MusicBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.MusicBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MusicBtn.FlatAppearance.BorderSize = 0
        Me.MusicBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.MusicBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.MusicBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.MusicBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MusicBtn.Location = New System.Drawing.Point(894, 12)
        Me.MusicBtn.Name = "MusicBtn"
        Me.MusicBtn.Size = New System.Drawing.Size(80, 80)
        Me.MusicBtn.TabIndex = 16
        Me.MusicBtn.UseVisualStyleBackColor = False
        '
        'MusicOffBtn
        '
        Me.MusicOffBtn.BackColor = System.Drawing.Color.Transparent
        Me.MusicOffBtn.BackgroundImage = CType(resources.GetObject("MusicOffBtn.BackgroundImage"), System.Drawing.Image)
        Me.MusicOffBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.MusicOffBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.MusicOffBtn.FlatAppearance.BorderSize = 0
        Me.MusicOffBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.MusicOffBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.MusicOffBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.MusicOffBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.MusicOffBtn.Location = New System.Drawing.Point(808, 12)
        Me.MusicOffBtn.Name = "MusicOffBtn"
        Me.MusicOffBtn.Size = New System.Drawing.Size(80, 80)
        Me.MusicOffBtn.TabIndex = 17
        Me.MusicOffBtn.UseVisualStyleBackColor = False
        '
        'TitlePic
        '
        Me.TitlePic.BackColor = System.Drawing.Color.Transparent
        Me.TitlePic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.TitlePic.Location = New System.Drawing.Point(305, 22)
        Me.TitlePic.Name = "TitlePic"
        Me.TitlePic.Size = New System.Drawing.Size(409, 90)
        Me.TitlePic.TabIndex = 18
        Me.TitlePic.TabStop = False
        '
        'HideTitleTimer
        '
        Me.HideTitleTimer.Interval = 5000
        '
        'MainMenuForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(986, 643)
        Me.ControlBox = False
        Me.Controls.Add(Me.TitlePic)
        Me.Controls.Add(Me.MusicOffBtn)
        Me.Controls.Add(Me.MusicBtn)
        Me.Controls.Add(Me.ProfileBtn)
        Me.Controls.Add(Me.DevLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.ProductLabel)
        Me.Controls.Add(Me.SettingsBtn)
        Me.Controls.Add(Me.WordMixBtn)
        Me.Controls.Add(Me.PussleMixBtn)
        Me.Controls.Add(Me.LetterMixBtn)
        Me.Controls.Add(Me.NumberMixBtn)
        Me.Controls.Add(Me.TeddyMixBtn)
        Me.Controls.Add(Me.StopBtn)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MainMenuForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.TitlePic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopBtn As System.Windows.Forms.Button
    Friend WithEvents TeddyMixBtn As System.Windows.Forms.Button
    Friend WithEvents NumberMixBtn As System.Windows.Forms.Button
    Friend WithEvents LetterMixBtn As System.Windows.Forms.Button
    Friend WithEvents PussleMixBtn As System.Windows.Forms.Button
    Friend WithEvents WordMixBtn As System.Windows.Forms.Button
    Friend WithEvents SettingsBtn As System.Windows.Forms.Button
    Friend WithEvents ProductLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents DevLabel As System.Windows.Forms.Label
    Friend WithEvents ProfileBtn As System.Windows.Forms.Button
    Friend WithEvents MusicBtn As System.Windows.Forms.Button
    Friend WithEvents MusicOffBtn As System.Windows.Forms.Button
    Friend WithEvents TitlePic As System.Windows.Forms.PictureBox
    Friend WithEvents HideTitleTimer As System.Windows.Forms.Timer

End Class
