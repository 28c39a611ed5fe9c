<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.StopBtn = New System.Windows.Forms.Button()
        Me.DevLabel = New System.Windows.Forms.Label()
        Me.PedagogyHeader = New System.Windows.Forms.Label()
        Me.Pedagogy = New System.Windows.Forms.Label()
        Me.Graphics = New System.Windows.Forms.Label()
        Me.GraphicsHeader = New System.Windows.Forms.Label()
        Me.Program = New System.Windows.Forms.Label()
        Me.ProgramHeader = New System.Windows.Forms.Label()
        Me.Voice = New System.Windows.Forms.Label()
        Me.VoiceHeader = New System.Windows.Forms.Label()
        Me.Music = New System.Windows.Forms.Label()
        Me.MusicHeader = New System.Windows.Forms.Label()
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
        Me.StopBtn.TabIndex = 7
        Me.StopBtn.UseVisualStyleBackColor = False
        '
        'DevLabel
        '
        Me.DevLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.DevLabel.AutoSize = True
        Me.DevLabel.BackColor = System.Drawing.Color.Transparent
        Me.DevLabel.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DevLabel.Location = New System.Drawing.Point(288, 681)
        Me.DevLabel.Name = "DevLabel"
        Me.DevLabel.Size = New System.Drawing.Size(484, 33)
        Me.DevLabel.TabIndex = 14
        Me.DevLabel.Text = "© 2012 Sunfield Learning Co && Oakridge Software Co"
        '
        'PedagogyHeader
        '
        Me.PedagogyHeader.AutoSize = True
        Me.PedagogyHeader.BackColor = System.Drawing.Color.Transparent
        Me.PedagogyHeader.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.PedagogyHeader.ForeColor = System.Drawing.Color.White
        Me.PedagogyHeader.Location = New System.Drawing.Point(284, 98)
        Me.PedagogyHeader.Name = "PedagogyHeader"
        Me.PedagogyHeader.Size = New System.Drawing.Size(134, 33)
        Me.PedagogyHeader.TabIndex = 15
        Me.PedagogyHeader.Text = "Pedagogik:"
        Me.PedagogyHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Pedagogy
        '
        Me.Pedagogy.AutoSize = True
        Me.Pedagogy.BackColor = System.Drawing.Color.Transparent
        Me.Pedagogy.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Pedagogy.Location = New System.Drawing.Point(261, 152)
        Me.Pedagogy.Name = "Pedagogy"
        Me.Pedagogy.Size = New System.Drawing.Size(181, 33)
        Me.Pedagogy.TabIndex = 16
        Me.Pedagogy.Text = "Maria Lindqvist"
        Me.Pedagogy.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Graphics
        '
        Me.Graphics.AutoSize = True
        Me.Graphics.BackColor = System.Drawing.Color.Transparent
        Me.Graphics.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Graphics.Location = New System.Drawing.Point(237, 277)
        Me.Graphics.Name = "Graphics"
        Me.Graphics.Size = New System.Drawing.Size(239, 33)
        Me.Graphics.TabIndex = 18
        Me.Graphics.Text = "Sara Berg"
        Me.Graphics.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GraphicsHeader
        '
        Me.GraphicsHeader.AutoSize = True
        Me.GraphicsHeader.BackColor = System.Drawing.Color.Transparent
        Me.GraphicsHeader.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.GraphicsHeader.ForeColor = System.Drawing.Color.White
        Me.GraphicsHeader.Location = New System.Drawing.Point(309, 223)
        Me.GraphicsHeader.Name = "GraphicsHeader"
        Me.GraphicsHeader.Size = New System.Drawing.Size(94, 33)
        Me.GraphicsHeader.TabIndex = 17
        Me.GraphicsHeader.Text = "Grafik:"
        Me.GraphicsHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Program
        '
        Me.Program.AutoSize = True
        Me.Program.BackColor = System.Drawing.Color.Transparent
        Me.Program.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Program.Location = New System.Drawing.Point(494, 152)
        Me.Program.Name = "Program"
        Me.Program.Size = New System.Drawing.Size(204, 33)
        Me.Program.TabIndex = 20
        Me.Program.Text = "Peter Holm"
        Me.Program.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgramHeader
        '
        Me.ProgramHeader.AutoSize = True
        Me.ProgramHeader.BackColor = System.Drawing.Color.Transparent
        Me.ProgramHeader.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ProgramHeader.ForeColor = System.Drawing.Color.White
        Me.ProgramHeader.Location = New System.Drawing.Point(502, 98)
        Me.ProgramHeader.Name = "ProgramHeader"
        Me.ProgramHeader.Size = New System.Drawing.Size(188, 33)
        Me.ProgramHeader.TabIndex = 19
        Me.ProgramHeader.Text = "Programmering:"
        Me.ProgramHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Voice
        '
        Me.Voice.AutoSize = True
        Me.Voice.BackColor = System.Drawing.Color.Transparent
        Me.Voice.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Voice.Location = New System.Drawing.Point(515, 277)
        Me.Voice.Name = "Voice"
        Me.Voice.Size = New System.Drawing.Size(150, 33)
        Me.Voice.TabIndex = 22
        Me.Voice.Text = "Lena Ek"
        Me.Voice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'VoiceHeader
        '
        Me.VoiceHeader.AutoSize = True
        Me.VoiceHeader.BackColor = System.Drawing.Color.Transparent
        Me.VoiceHeader.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VoiceHeader.ForeColor = System.Drawing.Color.White
        Me.VoiceHeader.Location = New System.Drawing.Point(523, 223)
        Me.VoiceHeader.Name = "VoiceHeader"
        Me.VoiceHeader.Size = New System.Drawing.Size(72, 33)
        Me.VoiceHeader.TabIndex = 21
        Me.VoiceHeader.Text = "Röst:"
        Me.VoiceHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Music
        '
        Me.Music.AutoSize = True
        Me.Music.BackColor = System.Drawing.Color.Transparent
        Me.Music.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Music.Location = New System.Drawing.Point(309, 407)
        Me.Music.Name = "Music"
        Me.Music.Size = New System.Drawing.Size(377, 33)
        Me.Music.TabIndex = 24
        Me.Music.Text = "Jonas Lindqvist && Olof Strand"
        Me.Music.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MusicHeader
        '
        Me.MusicHeader.AutoSize = True
        Me.MusicHeader.BackColor = System.Drawing.Color.Transparent
        Me.MusicHeader.Font = New System.Drawing.Font("Comic Sans MS", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.MusicHeader.ForeColor = System.Drawing.Color.White
        Me.MusicHeader.Location = New System.Drawing.Point(442, 349)
        Me.MusicHeader.Name = "MusicHeader"
        Me.MusicHeader.Size = New System.Drawing.Size(88, 33)
        Me.MusicHeader.TabIndex = 23
        Me.MusicHeader.Text = "Musik:"
        Me.MusicHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'AboutForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1022, 723)
        Me.ControlBox = False
        Me.Controls.Add(Me.Music)
        Me.Controls.Add(Me.MusicHeader)
        Me.Controls.Add(Me.Voice)
        Me.Controls.Add(Me.VoiceHeader)
        Me.Controls.Add(Me.Program)
        Me.Controls.Add(Me.ProgramHeader)
        Me.Controls.Add(Me.Graphics)
        Me.Controls.Add(Me.GraphicsHeader)
        Me.Controls.Add(Me.Pedagogy)
        Me.Controls.Add(Me.PedagogyHeader)
        Me.Controls.Add(Me.DevLabel)
        Me.Controls.Add(Me.StopBtn)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopBtn As System.Windows.Forms.Button
    Friend WithEvents DevLabel As System.Windows.Forms.Label
    Friend WithEvents PedagogyHeader As System.Windows.Forms.Label
    Friend WithEvents Pedagogy As System.Windows.Forms.Label
    Friend WithEvents Graphics As System.Windows.Forms.Label
    Friend WithEvents GraphicsHeader As System.Windows.Forms.Label
    Friend WithEvents Program As System.Windows.Forms.Label
    Friend WithEvents ProgramHeader As System.Windows.Forms.Label
    Friend WithEvents Voice As System.Windows.Forms.Label
    Friend WithEvents VoiceHeader As System.Windows.Forms.Label
    Friend WithEvents Music As System.Windows.Forms.Label
    Friend WithEvents MusicHeader As System.Windows.Forms.Label
End Class
