<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenceForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenceForm))
        Me.Part1Pic = New System.Windows.Forms.PictureBox()
        Me.Part2Pic = New System.Windows.Forms.PictureBox()
        Me.Part3Pic = New System.Windows.Forms.PictureBox()
        Me.Part4Pic = New System.Windows.Forms.PictureBox()
        Me.Part5Pic = New System.Windows.Forms.PictureBox()
        Me.Code1Text = New System.Windows.Forms.TextBox()
        Me.Code1Pic = New System.Windows.Forms.PictureBox()
        Me.Code2Pic = New System.Windows.Forms.PictureBox()
        Me.Code3Pic = New System.Windows.Forms.PictureBox()
        Me.Code4Pic = New System.Windows.Forms.PictureBox()
        Me.Code5Pic = New System.Windows.Forms.PictureBox()
        Me.NameText = New System.Windows.Forms.TextBox()
        Me.ExtraText = New System.Windows.Forms.TextBox()
        Me.Code2Text = New System.Windows.Forms.TextBox()
        Me.Code3Text = New System.Windows.Forms.TextBox()
        Me.Code4Text = New System.Windows.Forms.TextBox()
        Me.Code5Text = New System.Windows.Forms.TextBox()
        Me.CodeOffPic = New System.Windows.Forms.PictureBox()
        Me.CodeOnPic = New System.Windows.Forms.PictureBox()
        Me.LinkToBuy = New System.Windows.Forms.LinkLabel()
        CType(Me.Part1Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Part2Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Part3Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Part4Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Part5Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Code1Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Code2Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Code3Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Code4Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Code5Pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodeOffPic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CodeOnPic, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Part1Pic
        '
        Me.Part1Pic.BackColor = System.Drawing.Color.Transparent
        Me.Part1Pic.BackgroundImage = CType(resources.GetObject("Part1Pic.BackgroundImage"), System.Drawing.Image)
        Me.Part1Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Part1Pic.Location = New System.Drawing.Point(12, 120)
        Me.Part1Pic.Name = "Part1Pic"
        Me.Part1Pic.Size = New System.Drawing.Size(118, 80)
        Me.Part1Pic.TabIndex = 1
        Me.Part1Pic.TabStop = False
        '
        'Part2Pic
        '
        Me.Part2Pic.BackColor = System.Drawing.Color.Transparent
        Me.Part2Pic.BackgroundImage = CType(resources.GetObject("Part2Pic.BackgroundImage"), System.Drawing.Image)
        Me.Part2Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Part2Pic.Location = New System.Drawing.Point(12, 206)
        Me.Part2Pic.Name = "Part2Pic"
        Me.Part2Pic.Size = New System.Drawing.Size(118, 80)
        Me.Part2Pic.TabIndex = 2
        Me.Part2Pic.TabStop = False
        '
        'Part3Pic
        '
        Me.Part3Pic.BackColor = System.Drawing.Color.Transparent
        Me.Part3Pic.BackgroundImage = CType(resources.GetObject("Part3Pic.BackgroundImage"), System.Drawing.Image)
        Me.Part3Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Part3Pic.Location = New System.Drawing.Point(12, 292)
        Me.Part3Pic.Name = "Part3Pic"
        Me.Part3Pic.Size = New System.Drawing.Size(118, 80)
        Me.Part3Pic.TabIndex = 3
        Me.Part3Pic.TabStop = False
        '
        'Part4Pic
        '
        Me.Part4Pic.BackColor = System.Drawing.Color.Transparent
        Me.Part4Pic.BackgroundImage = CType(resources.GetObject("Part4Pic.BackgroundImage"), System.Drawing.Image)
        Me.Part4Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Part4Pic.Location = New System.Drawing.Point(12, 378)
        Me.Part4Pic.Name = "Part4Pic"
        Me.Part4Pic.Size = New System.Drawing.Size(118, 80)
        Me.Part4Pic.TabIndex = 4
        Me.Part4Pic.TabStop = False
        '
        'Part5Pic
        '
        Me.Part5Pic.BackColor = System.Drawing.Color.Transparent
        Me.Part5Pic.BackgroundImage = CType(resources.GetObject("Part5Pic.BackgroundImage"), System.Drawing.Image)
        Me.Part5Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Part5Pic.Location = New System.Drawing.Point(12, 464)
        Me.Part5Pic.Name = "Part5Pic"
        Me.Part5Pic.Size = New System.Drawing.Size(118, 80)
        Me.Part5Pic.TabIndex = 5
        Me.Part5Pic.TabStop = False
        '
        'Code1Text
        '
        Me.Code1Text.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Code1Text.Location = New System.Drawing.Point(136, 142)
        Me.Code1Text.Name = "Code1Text"
        Me.Code1Text.Size = New System.Drawing.Size(250, 42)
        Me.Code1Text.TabIndex = 2
        Me.Code1Text.Tag = "0"
        Me.Code1Text.Text = "AGRE434FD"
        '
        'Code1Pic
        '
        Me.Code1Pic.BackColor = System.Drawing.Color.Transparent
        Me.Code1Pic.BackgroundImage = CType(resources.GetObject("Code1Pic.BackgroundImage"), System.Drawing.Image)
        Me.Code1Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Code1Pic.Location = New System.Drawing.Point(392, 142)
        Me.Code1Pic.Name = "Code1Pic"
        Me.Code1Pic.Size = New System.Drawing.Size(50, 42)
        Me.Code1Pic.TabIndex = 7
        Me.Code1Pic.TabStop = False
        '
        'Code2Pic
        '
        Me.Code2Pic.BackColor = System.Drawing.Color.Transparent
        Me.Code2Pic.BackgroundImage = CType(resources.GetObject("Code2Pic.BackgroundImage"), System.Drawing.Image)
        Me.Code2Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Code2Pic.Location = New System.Drawing.Point(392, 225)
        Me.Code2Pic.Name = "Code2Pic"
        Me.Code2Pic.Size = New System.Drawing.Size(50, 42)
        Me.Code2Pic.TabIndex = 8
        Me.Code2Pic.TabStop = False
        '
        'Code3Pic
        '
        Me.Code3Pic.BackColor = System.Drawing.Color.Transparent
        Me.Code3Pic.BackgroundImage = CType(resources.GetObject("Code3Pic.BackgroundImage"), System.Drawing.Image)
        Me.Code3Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Code3Pic.Location = New System.Drawing.Point(392, 311)
        Me.Code3Pic.Name = "Code3Pic"
        Me.Code3Pic.Size = New System.Drawing.Size(50, 42)
        Me.Code3Pic.TabIndex = 9
        Me.Code3Pic.TabStop = False
        '
        'Code4Pic
        '
        Me.Code4Pic.BackColor = System.Drawing.Color.Transparent
        Me.Code4Pic.BackgroundImage = CType(resources.GetObject("Code4Pic.BackgroundImage"), System.Drawing.Image)
        Me.Code4Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Code4Pic.Location = New System.Drawing.Point(392, 395)
        Me.Code4Pic.Name = "Code4Pic"
        Me.Code4Pic.Size = New System.Drawing.Size(50, 42)
        Me.Code4Pic.TabIndex = 10
        Me.Code4Pic.TabStop = False
        '
        'Code5Pic
        '
        Me.Code5Pic.BackColor = System.Drawing.Color.Transparent
        Me.Code5Pic.BackgroundImage = CType(resources.GetObject("Code5Pic.BackgroundImage"), System.Drawing.Image)
        Me.Code5Pic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.Code5Pic.Location = New System.Drawing.Point(392, 484)
        Me.Code5Pic.Name = "Code5Pic"
        Me.Code5Pic.Size = New System.Drawing.Size(50, 42)
        Me.Code5Pic.TabIndex = 11
        Me.Code5Pic.TabStop = False
        '
        'NameText
        '
        Me.NameText.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.NameText.Location = New System.Drawing.Point(12, 12)
        Me.NameText.Name = "NameText"
        Me.NameText.Size = New System.Drawing.Size(451, 42)
        Me.NameText.TabIndex = 0
        Me.NameText.Text = "Early Years Mix"
        '
        'ExtraText
        '
        Me.ExtraText.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ExtraText.Location = New System.Drawing.Point(12, 60)
        Me.ExtraText.Name = "ExtraText"
        Me.ExtraText.Size = New System.Drawing.Size(451, 42)
        Me.ExtraText.TabIndex = 1
        Me.ExtraText.Text = "Malmö Sweden"
        '
        'Code2Text
        '
        Me.Code2Text.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Code2Text.Location = New System.Drawing.Point(136, 225)
        Me.Code2Text.Name = "Code2Text"
        Me.Code2Text.Size = New System.Drawing.Size(250, 42)
        Me.Code2Text.TabIndex = 3
        Me.Code2Text.Tag = "1"
        Me.Code2Text.Text = "AGRE434FD"
        '
        'Code3Text
        '
        Me.Code3Text.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Code3Text.Location = New System.Drawing.Point(136, 311)
        Me.Code3Text.Name = "Code3Text"
        Me.Code3Text.Size = New System.Drawing.Size(250, 42)
        Me.Code3Text.TabIndex = 4
        Me.Code3Text.Tag = "2"
        Me.Code3Text.Text = "AGRE434FD"
        '
        'Code4Text
        '
        Me.Code4Text.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Code4Text.Location = New System.Drawing.Point(136, 395)
        Me.Code4Text.Name = "Code4Text"
        Me.Code4Text.Size = New System.Drawing.Size(250, 42)
        Me.Code4Text.TabIndex = 5
        Me.Code4Text.Tag = "3"
        Me.Code4Text.Text = "AGRE434FD"
        '
        'Code5Text
        '
        Me.Code5Text.Font = New System.Drawing.Font("Arial", 30.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.Code5Text.Location = New System.Drawing.Point(136, 484)
        Me.Code5Text.Name = "Code5Text"
        Me.Code5Text.Size = New System.Drawing.Size(250, 42)
        Me.Code5Text.TabIndex = 6
        Me.Code5Text.Tag = "4"
        Me.Code5Text.Text = "AGRE434FD"
        '
        'CodeOffPic
        '
        Me.CodeOffPic.BackColor = System.Drawing.Color.Transparent
        Me.CodeOffPic.BackgroundImage = CType(resources.GetObject("CodeOffPic.BackgroundImage"), System.Drawing.Image)
        Me.CodeOffPic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CodeOffPic.Location = New System.Drawing.Point(68, 550)
        Me.CodeOffPic.Name = "CodeOffPic"
        Me.CodeOffPic.Size = New System.Drawing.Size(50, 42)
        Me.CodeOffPic.TabIndex = 32
        Me.CodeOffPic.TabStop = False
        Me.CodeOffPic.Visible = False
        '
        'CodeOnPic
        '
        Me.CodeOnPic.BackColor = System.Drawing.Color.Transparent
        Me.CodeOnPic.BackgroundImage = CType(resources.GetObject("CodeOnPic.BackgroundImage"), System.Drawing.Image)
        Me.CodeOnPic.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.CodeOnPic.Location = New System.Drawing.Point(12, 550)
        Me.CodeOnPic.Name = "CodeOnPic"
        Me.CodeOnPic.Size = New System.Drawing.Size(50, 42)
        Me.CodeOnPic.TabIndex = 31
        Me.CodeOnPic.TabStop = False
        Me.CodeOnPic.Visible = False
        '
        'LinkToBuy
        '
        Me.LinkToBuy.AutoSize = True
        Me.LinkToBuy.Location = New System.Drawing.Point(195, 545)
        Me.LinkToBuy.Name = "LinkToBuy"
        Me.LinkToBuy.Size = New System.Drawing.Size(88, 13)
        Me.LinkToBuy.TabIndex = 33
        Me.LinkToBuy.TabStop = True
        Me.LinkToBuy.Text = "www.brisalia.se"
        '
        'LicenceForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSkyBlue
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.ClientSize = New System.Drawing.Size(478, 572)
        Me.Controls.Add(Me.LinkToBuy)
        Me.Controls.Add(Me.CodeOffPic)
        Me.Controls.Add(Me.CodeOnPic)
        Me.Controls.Add(Me.Code5Text)
        Me.Controls.Add(Me.Code4Text)
        Me.Controls.Add(Me.Code3Text)
        Me.Controls.Add(Me.Code2Text)
        Me.Controls.Add(Me.ExtraText)
        Me.Controls.Add(Me.NameText)
        Me.Controls.Add(Me.Code5Pic)
        Me.Controls.Add(Me.Code4Pic)
        Me.Controls.Add(Me.Code3Pic)
        Me.Controls.Add(Me.Code2Pic)
        Me.Controls.Add(Me.Code1Pic)
        Me.Controls.Add(Me.Code1Text)
        Me.Controls.Add(Me.Part5Pic)
        Me.Controls.Add(Me.Part4Pic)
        Me.Controls.Add(Me.Part3Pic)
        Me.Controls.Add(Me.Part2Pic)
        Me.Controls.Add(Me.Part1Pic)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LicenceForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.Part1Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Part2Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Part3Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Part4Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Part5Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Code1Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Code2Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Code3Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Code4Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Code5Pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodeOffPic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CodeOnPic, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Part1Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Part2Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Part3Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Part4Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Part5Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Code1Text As System.Windows.Forms.TextBox
    Friend WithEvents Code1Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Code2Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Code3Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Code4Pic As System.Windows.Forms.PictureBox
    Friend WithEvents Code5Pic As System.Windows.Forms.PictureBox
    Friend WithEvents NameText As System.Windows.Forms.TextBox
    Friend WithEvents ExtraText As System.Windows.Forms.TextBox
    Friend WithEvents Code2Text As System.Windows.Forms.TextBox
    Friend WithEvents Code3Text As System.Windows.Forms.TextBox
    Friend WithEvents Code4Text As System.Windows.Forms.TextBox
    Friend WithEvents Code5Text As System.Windows.Forms.TextBox
    Friend WithEvents CodeOffPic As System.Windows.Forms.PictureBox
    Friend WithEvents CodeOnPic As System.Windows.Forms.PictureBox
    Friend WithEvents LinkToBuy As System.Windows.Forms.LinkLabel

End Class
