<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PaintAndMoreLoad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PaintAndMoreLoad))
        Me.StopPic = New System.Windows.Forms.PictureBox
        Me.OKPic = New System.Windows.Forms.PictureBox
        Me.FileList = New System.Windows.Forms.ListBox
        Me.DelPic = New System.Windows.Forms.PictureBox
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DelPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.StopPic.Location = New System.Drawing.Point(308, 262)
        Me.StopPic.Name = "StopPic"
        Me.StopPic.Size = New System.Drawing.Size(62, 62)
        Me.StopPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.StopPic.TabIndex = 23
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
        Me.OKPic.Location = New System.Drawing.Point(376, 262)
        Me.OKPic.Name = "OKPic"
        Me.OKPic.Size = New System.Drawing.Size(62, 62)
        Me.OKPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.OKPic.TabIndex = 22
        Me.OKPic.TabStop = False
        '
        'FileList
        '
        Me.FileList.Font = New System.Drawing.Font("Microsoft Sans Serif", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.FileList.FormattingEnabled = True
        Me.FileList.HorizontalScrollbar = True
        Me.FileList.ItemHeight = 20
        Me.FileList.Location = New System.Drawing.Point(12, 12)
        Me.FileList.Name = "FileList"
        Me.FileList.Size = New System.Drawing.Size(426, 244)
        Me.FileList.TabIndex = 21
        '
        'DelPic
        '
        Me.DelPic.BackColor = System.Drawing.Color.White
        Me.DelPic.BackgroundImage = CType(resources.GetObject("DelPic.BackgroundImage"), System.Drawing.Image)
        Me.DelPic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.DelPic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DelPic.Cursor = System.Windows.Forms.Cursors.Hand
        Me.DelPic.ErrorImage = Nothing
        Me.DelPic.InitialImage = Nothing
        Me.DelPic.Location = New System.Drawing.Point(12, 263)
        Me.DelPic.Name = "DelPic"
        Me.DelPic.Size = New System.Drawing.Size(62, 62)
        Me.DelPic.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.DelPic.TabIndex = 24
        Me.DelPic.TabStop = False
        '
        'PaintAndMoreLoad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(454, 337)
        Me.Controls.Add(Me.DelPic)
        Me.Controls.Add(Me.StopPic)
        Me.Controls.Add(Me.OKPic)
        Me.Controls.Add(Me.FileList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PaintAndMoreLoad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.StopPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OKPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DelPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StopPic As System.Windows.Forms.PictureBox
    Friend WithEvents OKPic As System.Windows.Forms.PictureBox
    Friend WithEvents FileList As System.Windows.Forms.ListBox
    Friend WithEvents DelPic As System.Windows.Forms.PictureBox
End Class
