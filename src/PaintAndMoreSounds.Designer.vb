<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PaintAndMoreSounds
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PaintAndMoreSounds))
        Me.SoundList = New System.Windows.Forms.ListBox
        Me.StopPic = New System.Windows.Forms.PictureBox
        Me.OKPic = New System.Windows.Forms.PictureBox
        Me.PlayBtn = New System.Windows.Forms.PictureBox
        Me.DelSound = New System.Windows.Forms.PictureBox
        Me.AddSound = New System.Windows.Forms.PictureBox
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PlayBtn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DelSound, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AddSound, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SoundList
        '
        Me.SoundList.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.SoundList.FormattingEnabled = True
        Me.SoundList.HorizontalScrollbar = True
        Me.SoundList.ItemHeight = 20
        Me.SoundList.Location = New System.Drawing.Point(12, 13)
        Me.SoundList.Name = "SoundList"
        Me.SoundList.Size = New System.Drawing.Size(732, 244)
        Me.SoundList.TabIndex = 0
        '
        'StopPic
        '
        Me.StopPic.BackColor = System.Drawing.Color.White
        Me.StopPic.BackgroundImage = CType(resources.GetObject("StopPic.BackgroundImage"), System.Drawing.Image)
        Me.StopPic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.StopPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.StopPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.StopPic.ErrorImage = Nothing
        Me.StopPic.InitialImage = Nothing
        Me.StopPic.Location = New System.Drawing.Point(604, 262)
        Me.StopPic.Name = "StopPic"
        Me.StopPic.Size = New System.Drawing.Size(62, 62)
        Me.StopPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.StopPic.TabIndex = 20
        Me.StopPic.TabStop = False
        '
        'OKPic
        '
        Me.OKPic.BackColor = System.Drawing.Color.White
        Me.OKPic.BackgroundImage = CType(resources.GetObject("OKPic.BackgroundImage"), System.Drawing.Image)
        Me.OKPic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.OKPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OKPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.OKPic.ErrorImage = Nothing
        Me.OKPic.InitialImage = Nothing
        Me.OKPic.Location = New System.Drawing.Point(682, 262)
        Me.OKPic.Name = "OKPic"
        Me.OKPic.Size = New System.Drawing.Size(62, 62)
        Me.OKPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.OKPic.TabIndex = 19
        Me.OKPic.TabStop = False
        '
        'PlayBtn
        '
        Me.PlayBtn.BackColor = System.Drawing.Color.White
        Me.PlayBtn.BackgroundImage = CType(resources.GetObject("PlayBtn.BackgroundImage"), System.Drawing.Image)
        Me.PlayBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PlayBtn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PlayBtn.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PlayBtn.ErrorImage = Nothing
        Me.PlayBtn.InitialImage = Nothing
        Me.PlayBtn.Location = New System.Drawing.Point(12, 263)
        Me.PlayBtn.Name = "PlayBtn"
        Me.PlayBtn.Size = New System.Drawing.Size(62, 62)
        Me.PlayBtn.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PlayBtn.TabIndex = 21
        Me.PlayBtn.TabStop = False
        '
        'DelSound
        '
        Me.DelSound.BackColor = System.Drawing.Color.White
        Me.DelSound.BackgroundImage = CType(resources.GetObject("DelSound.BackgroundImage"), System.Drawing.Image)
        Me.DelSound.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.DelSound.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelSound.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelSound.ErrorImage = Nothing
        Me.DelSound.InitialImage = Nothing
        Me.DelSound.Location = New System.Drawing.Point(168, 262)
        Me.DelSound.Name = "DelSound"
        Me.DelSound.Size = New System.Drawing.Size(62, 62)
        Me.DelSound.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.DelSound.TabIndex = 25
        Me.DelSound.TabStop = False
        '
        'AddSound
        '
        Me.AddSound.BackColor = System.Drawing.Color.White
        Me.AddSound.BackgroundImage = CType(resources.GetObject("AddSound.BackgroundImage"), System.Drawing.Image)
        Me.AddSound.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.AddSound.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AddSound.Cursor = System.Windows.Forms.Cursors.Hand
        Me.AddSound.ErrorImage = Nothing
        Me.AddSound.InitialImage = Nothing
        Me.AddSound.Location = New System.Drawing.Point(90, 262)
        Me.AddSound.Name = "AddSound"
        Me.AddSound.Size = New System.Drawing.Size(62, 62)
        Me.AddSound.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.AddSound.TabIndex = 26
        Me.AddSound.TabStop = False
        '
        'PaintAndMoreSounds
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(756, 336)
        Me.Controls.Add(Me.AddSound)
        Me.Controls.Add(Me.DelSound)
        Me.Controls.Add(Me.PlayBtn)
        Me.Controls.Add(Me.StopPic)
        Me.Controls.Add(Me.OKPic)
        Me.Controls.Add(Me.SoundList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PaintAndMoreSounds"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "PaintAndMoreSounds"
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PlayBtn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DelSound, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AddSound, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SoundList As System.Windows.Forms.ListBox
    Friend WithEvents StopPic As System.Windows.Forms.PictureBox
    Friend WithEvents OKPic As System.Windows.Forms.PictureBox
    Friend WithEvents PlayBtn As System.Windows.Forms.PictureBox
    Friend WithEvents DelSound As System.Windows.Forms.PictureBox
    Friend WithEvents AddSound As System.Windows.Forms.PictureBox
End Class
