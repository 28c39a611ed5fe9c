<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OptionsForm))
        Me.StopBtn = New System.Windows.Forms.Button()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.DevLabel = New System.Windows.Forms.Label()
        Me.ProductLabel = New System.Windows.Forms.Label()
        Me.CopyrightBtn = New System.Windows.Forms.Button()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ManualBtn = New System.Windows.Forms.Button()
        Me.GuideBtn = New System.Windows.Forms.Button()
        Me.LockBtn = New System.Windows.Forms.Button()
        Me.LockOffBtn = New System.Windows.Forms.Button()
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
        Me.StopBtn.TabIndex = 6
        Me.StopBtn.UseVisualStyleBackColor = False
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VersionLabel.Location = New System.Drawing.Point(827, 576)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(139, 33)
        Me.VersionLabel.TabIndex = 14
        Me.VersionLabel.Text = "Version 1.0"
        '
        'DevLabel
        '
        Me.DevLabel.AutoSize = True
        Me.DevLabel.BackColor = System.Drawing.Color.Transparent
        Me.DevLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DevLabel.Location = New System.Drawing.Point(252, 576)
        Me.DevLabel.Name = "DevLabel"
        Me.DevLabel.Size = New System.Drawing.Size(480, 33)
        Me.DevLabel.TabIndex = 13
        Me.DevLabel.Text = "© 2012 LanveNor Program AB && Welsaro AB"
        '
        'ProductLabel
        '
        Me.ProductLabel.AutoSize = True
        Me.ProductLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProductLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ProductLabel.Location = New System.Drawing.Point(12, 576)
        Me.ProductLabel.Name = "ProductLabel"
        Me.ProductLabel.Size = New System.Drawing.Size(189, 33)
        Me.ProductLabel.TabIndex = 12
        Me.ProductLabel.Text = "Förskoleavtalet"
        '
        'CopyrightBtn
        '
        Me.CopyrightBtn.BackColor = System.Drawing.Color.Transparent
        Me.CopyrightBtn.BackgroundImage = CType(resources.GetObject("CopyrightBtn.BackgroundImage"), System.Drawing.Image)
        Me.CopyrightBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CopyrightBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.CopyrightBtn.FlatAppearance.BorderSize = 0
        Me.CopyrightBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.CopyrightBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.CopyrightBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.CopyrightBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CopyrightBtn.Location = New System.Drawing.Point(886, 12)
        Me.CopyrightBtn.Name = "CopyrightBtn"
        Me.CopyrightBtn.Size = New System.Drawing.Size(80, 80)
        Me.CopyrightBtn.TabIndex = 15
        Me.CopyrightBtn.UseVisualStyleBackColor = False
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoSize = True
        Me.InfoLabel.BackColor = System.Drawing.Color.Transparent
        Me.InfoLabel.Font = New System.Drawing.Font("Comic Sans MS", 32.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.InfoLabel.Location = New System.Drawing.Point(98, 9)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(822, 45)
        Me.InfoLabel.TabIndex = 17
        Me.InfoLabel.Text = "För musmarkören över en symbol för mer information"
        '
        'ManualBtn
        '
        Me.ManualBtn.BackColor = System.Drawing.Color.Transparent
        Me.ManualBtn.BackgroundImage = CType(resources.GetObject("ManualBtn.BackgroundImage"), System.Drawing.Image)
        Me.ManualBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ManualBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ManualBtn.FlatAppearance.BorderSize = 0
        Me.ManualBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.ManualBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.ManualBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ManualBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ManualBtn.Location = New System.Drawing.Point(12, 184)
        Me.ManualBtn.Name = "ManualBtn"
        Me.ManualBtn.Size = New System.Drawing.Size(80, 80)
        Me.ManualBtn.TabIndex = 18
        Me.ManualBtn.UseVisualStyleBackColor = False
        '
        'GuideBtn
        '
        Me.GuideBtn.BackColor = System.Drawing.Color.Transparent
        Me.GuideBtn.BackgroundImage = CType(resources.GetObject("GuideBtn.BackgroundImage"), System.Drawing.Image)
        Me.GuideBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.GuideBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.GuideBtn.FlatAppearance.BorderSize = 0
        Me.GuideBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.GuideBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.GuideBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.GuideBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GuideBtn.Location = New System.Drawing.Point(12, 270)
        Me.GuideBtn.Name = "GuideBtn"
        Me.GuideBtn.Size = New System.Drawing.Size(80, 80)
        Me.GuideBtn.TabIndex = 19
        Me.GuideBtn.UseVisualStyleBackColor = False
        '
        'LockBtn
        '
        Me.LockBtn.BackColor = System.Drawing.Color.Transparent
        Me.LockBtn.BackgroundImage = CType(resources.GetObject("LockBtn.BackgroundImage"), System.Drawing.Image)
        Me.LockBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.LockBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LockBtn.FlatAppearance.BorderSize = 0
        Me.LockBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.LockBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.LockBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.LockBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LockBtn.Location = New System.Drawing.Point(12, 98)
        Me.LockBtn.Name = "LockBtn"
        Me.LockBtn.Size = New System.Drawing.Size(80, 80)
        Me.LockBtn.TabIndex = 20
        Me.LockBtn.UseVisualStyleBackColor = False
        '
        'LockOffBtn
        '
        Me.LockOffBtn.BackColor = System.Drawing.Color.Transparent
        Me.LockOffBtn.BackgroundImage = CType(resources.GetObject("LockOffBtn.BackgroundImage"), System.Drawing.Image)
        Me.LockOffBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.LockOffBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LockOffBtn.FlatAppearance.BorderSize = 0
        Me.LockOffBtn.FlatAppearance.CheckedBackColor = System.Drawing.Color.Transparent
        Me.LockOffBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.LockOffBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.LockOffBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LockOffBtn.Location = New System.Drawing.Point(106, 98)
        Me.LockOffBtn.Name = "LockOffBtn"
        Me.LockOffBtn.Size = New System.Drawing.Size(80, 80)
        Me.LockOffBtn.TabIndex = 21
        Me.LockOffBtn.UseVisualStyleBackColor = False
        '
        'OptionsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(978, 618)
        Me.ControlBox = False
        Me.Controls.Add(Me.LockOffBtn)
        Me.Controls.Add(Me.LockBtn)
        Me.Controls.Add(Me.GuideBtn)
        Me.Controls.Add(Me.ManualBtn)
        Me.Controls.Add(Me.InfoLabel)
        Me.Controls.Add(Me.CopyrightBtn)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.DevLabel)
        Me.Controls.Add(Me.ProductLabel)
        Me.Controls.Add(Me.StopBtn)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "OptionsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopBtn As System.Windows.Forms.Button
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents DevLabel As System.Windows.Forms.Label
    Friend WithEvents ProductLabel As System.Windows.Forms.Label
    Friend WithEvents CopyrightBtn As System.Windows.Forms.Button
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ManualBtn As System.Windows.Forms.Button
    Friend WithEvents GuideBtn As System.Windows.Forms.Button
    Friend WithEvents LockBtn As System.Windows.Forms.Button
    Friend WithEvents LockOffBtn As System.Windows.Forms.Button
End Class
