<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashForm))
        Me.LicenceNameLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.SplashTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CopyLabel = New System.Windows.Forms.Label()
        Me.RightTeddy = New System.Windows.Forms.PictureBox()
        Me.LeftTeddy = New System.Windows.Forms.PictureBox()
        CType(Me.RightTeddy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftTeddy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LicenceNameLabel
        '
        Me.LicenceNameLabel.AutoSize = True
        Me.LicenceNameLabel.BackColor = System.Drawing.Color.Transparent
        Me.LicenceNameLabel.Font = New System.Drawing.Font("Comic Sans MS", 36.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LicenceNameLabel.ForeColor = System.Drawing.Color.White
        Me.LicenceNameLabel.Location = New System.Drawing.Point(232, 426)
        Me.LicenceNameLabel.Name = "LicenceNameLabel"
        Me.LicenceNameLabel.Size = New System.Drawing.Size(337, 50)
        Me.LicenceNameLabel.TabIndex = 14
        Me.LicenceNameLabel.Text = "LicenceNameLabel"
        Me.LicenceNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VersionLabel.ForeColor = System.Drawing.Color.White
        Me.VersionLabel.Location = New System.Drawing.Point(643, 566)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.Size = New System.Drawing.Size(145, 25)
        Me.VersionLabel.TabIndex = 26
        Me.VersionLabel.Text = "Version Label"
        '
        'SplashTimer
        '
        Me.SplashTimer.Interval = 3500
        '
        'CopyLabel
        '
        Me.CopyLabel.AutoSize = True
        Me.CopyLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopyLabel.Font = New System.Drawing.Font("Comic Sans MS", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.CopyLabel.ForeColor = System.Drawing.Color.White
        Me.CopyLabel.Location = New System.Drawing.Point(14, 523)
        Me.CopyLabel.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.CopyLabel.Name = "CopyLabel"
        Me.CopyLabel.Size = New System.Drawing.Size(487, 25)
        Me.CopyLabel.TabIndex = 27
        Me.CopyLabel.Text = "Copyright @ 2012 Example Software Ltd - Sample Publishing Ltd"
        '
        'RightTeddy
        '
        Me.RightTeddy.BackColor = System.Drawing.Color.Transparent
        Me.RightTeddy.BackgroundImage = CType(resources.GetObject("RightTeddy.BackgroundImage"), System.Drawing.Image)
        Me.RightTeddy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.RightTeddy.Location = New System.Drawing.Point(562, 100)
        Me.RightTeddy.Name = "RightTeddy"
        Me.RightTeddy.Size = New System.Drawing.Size(226, 250)
        Me.RightTeddy.TabIndex = 29
        Me.RightTeddy.TabStop = False
        '
        'LeftTeddy
        '
        Me.LeftTeddy.BackColor = System.Drawing.Color.Transparent
        Me.LeftTeddy.BackgroundImage = CType(resources.GetObject("LeftTeddy.BackgroundImage"), System.Drawing.Image)
        Me.LeftTeddy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.LeftTeddy.Location = New System.Drawing.Point(12, 100)
        Me.LeftTeddy.Name = "LeftTeddy"
        Me.LeftTeddy.Size = New System.Drawing.Size(226, 250)
        Me.LeftTeddy.TabIndex = 30
        Me.LeftTeddy.TabStop = False
        '
        'SplashForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.ControlBox = False
        Me.Controls.Add(Me.LeftTeddy)
        Me.Controls.Add(Me.LicenceNameLabel)
        Me.Controls.Add(Me.RightTeddy)
        Me.Controls.Add(Me.CopyLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.RightTeddy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftTeddy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LicenceNameLabel As System.Windows.Forms.Label
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
    Friend WithEvents SplashTimer As System.Windows.Forms.Timer
    Friend WithEvents CopyLabel As System.Windows.Forms.Label
    Friend WithEvents RightTeddy As System.Windows.Forms.PictureBox
    Friend WithEvents LeftTeddy As System.Windows.Forms.PictureBox
End Class
