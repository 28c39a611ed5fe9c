<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MemorySelectList
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MemorySelectList))
        Me.memanimals = New System.Windows.Forms.PictureBox
        Me.membirds = New System.Windows.Forms.PictureBox
        Me.memclothes = New System.Windows.Forms.PictureBox
        Me.memflowers = New System.Windows.Forms.PictureBox
        Me.memhousehold = New System.Windows.Forms.PictureBox
        Me.memfurniture = New System.Windows.Forms.PictureBox
        Me.memphotos = New System.Windows.Forms.PictureBox
        Me.memfood = New System.Windows.Forms.PictureBox
        Me.allwords = New System.Windows.Forms.PictureBox
        Me.memvehicles = New System.Windows.Forms.PictureBox
        Me.memvegetables = New System.Windows.Forms.PictureBox
        Me.memmushrooms = New System.Windows.Forms.PictureBox
        CType(Me.memanimals, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.membirds, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memclothes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memflowers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memhousehold, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memfurniture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memphotos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memfood, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.allwords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memvehicles, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memvegetables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.memmushrooms, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'memanimals
        '
        Me.memanimals.BackColor = System.Drawing.Color.White
        Me.memanimals.BackgroundImage = CType(resources.GetObject("memanimals.BackgroundImage"), System.Drawing.Image)
        Me.memanimals.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memanimals.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memanimals.Location = New System.Drawing.Point(10, 10)
        Me.memanimals.Name = "memanimals"
        Me.memanimals.Size = New System.Drawing.Size(160, 105)
        Me.memanimals.TabIndex = 0
        Me.memanimals.TabStop = False
        '
        'membirds
        '
        Me.membirds.BackColor = System.Drawing.Color.White
        Me.membirds.BackgroundImage = CType(resources.GetObject("membirds.BackgroundImage"), System.Drawing.Image)
        Me.membirds.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.membirds.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.membirds.Location = New System.Drawing.Point(176, 10)
        Me.membirds.Name = "membirds"
        Me.membirds.Size = New System.Drawing.Size(160, 105)
        Me.membirds.TabIndex = 1
        Me.membirds.TabStop = False
        '
        'memclothes
        '
        Me.memclothes.BackColor = System.Drawing.Color.White
        Me.memclothes.BackgroundImage = CType(resources.GetObject("memclothes.BackgroundImage"), System.Drawing.Image)
        Me.memclothes.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memclothes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memclothes.Location = New System.Drawing.Point(342, 10)
        Me.memclothes.Name = "memclothes"
        Me.memclothes.Size = New System.Drawing.Size(160, 105)
        Me.memclothes.TabIndex = 2
        Me.memclothes.TabStop = False
        '
        'memflowers
        '
        Me.memflowers.BackColor = System.Drawing.Color.White
        Me.memflowers.BackgroundImage = CType(resources.GetObject("memflowers.BackgroundImage"), System.Drawing.Image)
        Me.memflowers.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memflowers.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memflowers.Location = New System.Drawing.Point(508, 10)
        Me.memflowers.Name = "memflowers"
        Me.memflowers.Size = New System.Drawing.Size(160, 105)
        Me.memflowers.TabIndex = 3
        Me.memflowers.TabStop = False
        '
        'memhousehold
        '
        Me.memhousehold.BackColor = System.Drawing.Color.White
        Me.memhousehold.BackgroundImage = CType(resources.GetObject("memhousehold.BackgroundImage"), System.Drawing.Image)
        Me.memhousehold.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memhousehold.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memhousehold.Location = New System.Drawing.Point(508, 121)
        Me.memhousehold.Name = "memhousehold"
        Me.memhousehold.Size = New System.Drawing.Size(160, 105)
        Me.memhousehold.TabIndex = 7
        Me.memhousehold.TabStop = False
        '
        'memfurniture
        '
        Me.memfurniture.BackColor = System.Drawing.Color.White
        Me.memfurniture.BackgroundImage = CType(resources.GetObject("memfurniture.BackgroundImage"), System.Drawing.Image)
        Me.memfurniture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memfurniture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memfurniture.Location = New System.Drawing.Point(342, 121)
        Me.memfurniture.Name = "memfurniture"
        Me.memfurniture.Size = New System.Drawing.Size(160, 105)
        Me.memfurniture.TabIndex = 6
        Me.memfurniture.TabStop = False
        '
        'memphotos
        '
        Me.memphotos.BackColor = System.Drawing.Color.White
        Me.memphotos.BackgroundImage = CType(resources.GetObject("memphotos.BackgroundImage"), System.Drawing.Image)
        Me.memphotos.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memphotos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memphotos.Location = New System.Drawing.Point(342, 232)
        Me.memphotos.Name = "memphotos"
        Me.memphotos.Size = New System.Drawing.Size(160, 105)
        Me.memphotos.TabIndex = 5
        Me.memphotos.TabStop = False
        '
        'memfood
        '
        Me.memfood.BackColor = System.Drawing.Color.White
        Me.memfood.BackgroundImage = CType(resources.GetObject("memfood.BackgroundImage"), System.Drawing.Image)
        Me.memfood.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memfood.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memfood.Location = New System.Drawing.Point(10, 121)
        Me.memfood.Name = "memfood"
        Me.memfood.Size = New System.Drawing.Size(160, 105)
        Me.memfood.TabIndex = 4
        Me.memfood.TabStop = False
        '
        'allwords
        '
        Me.allwords.BackColor = System.Drawing.Color.White
        Me.allwords.BackgroundImage = CType(resources.GetObject("allwords.BackgroundImage"), System.Drawing.Image)
        Me.allwords.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.allwords.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.allwords.Location = New System.Drawing.Point(508, 232)
        Me.allwords.Name = "allwords"
        Me.allwords.Size = New System.Drawing.Size(160, 105)
        Me.allwords.TabIndex = 11
        Me.allwords.TabStop = False
        '
        'memvehicles
        '
        Me.memvehicles.BackColor = System.Drawing.Color.White
        Me.memvehicles.BackgroundImage = CType(resources.GetObject("memvehicles.BackgroundImage"), System.Drawing.Image)
        Me.memvehicles.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memvehicles.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memvehicles.Location = New System.Drawing.Point(176, 121)
        Me.memvehicles.Name = "memvehicles"
        Me.memvehicles.Size = New System.Drawing.Size(160, 105)
        Me.memvehicles.TabIndex = 10
        Me.memvehicles.TabStop = False
        '
        'memvegetables
        '
        Me.memvegetables.BackColor = System.Drawing.Color.White
        Me.memvegetables.BackgroundImage = CType(resources.GetObject("memvegetables.BackgroundImage"), System.Drawing.Image)
        Me.memvegetables.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memvegetables.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memvegetables.Location = New System.Drawing.Point(176, 232)
        Me.memvegetables.Name = "memvegetables"
        Me.memvegetables.Size = New System.Drawing.Size(160, 105)
        Me.memvegetables.TabIndex = 9
        Me.memvegetables.TabStop = False
        '
        'memmushrooms
        '
        Me.memmushrooms.BackColor = System.Drawing.Color.White
        Me.memmushrooms.BackgroundImage = CType(resources.GetObject("memmushrooms.BackgroundImage"), System.Drawing.Image)
        Me.memmushrooms.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.memmushrooms.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.memmushrooms.Location = New System.Drawing.Point(10, 232)
        Me.memmushrooms.Name = "memmushrooms"
        Me.memmushrooms.Size = New System.Drawing.Size(160, 105)
        Me.memmushrooms.TabIndex = 8
        Me.memmushrooms.TabStop = False
        '
        'MemorySelectList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(684, 348)
        Me.Controls.Add(Me.allwords)
        Me.Controls.Add(Me.memvehicles)
        Me.Controls.Add(Me.memvegetables)
        Me.Controls.Add(Me.memmushrooms)
        Me.Controls.Add(Me.memhousehold)
        Me.Controls.Add(Me.memfurniture)
        Me.Controls.Add(Me.memphotos)
        Me.Controls.Add(Me.memfood)
        Me.Controls.Add(Me.memflowers)
        Me.Controls.Add(Me.memclothes)
        Me.Controls.Add(Me.membirds)
        Me.Controls.Add(Me.memanimals)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MemorySelectList"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.memanimals, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.membirds, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memclothes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memflowers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memhousehold, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memfurniture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memphotos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memfood, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.allwords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memvehicles, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memvegetables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.memmushrooms, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents memanimals As System.Windows.Forms.PictureBox
    Friend WithEvents membirds As System.Windows.Forms.PictureBox
    Friend WithEvents memclothes As System.Windows.Forms.PictureBox
    Friend WithEvents memflowers As System.Windows.Forms.PictureBox
    Friend WithEvents memhousehold As System.Windows.Forms.PictureBox
    Friend WithEvents memfurniture As System.Windows.Forms.PictureBox
    Friend WithEvents memphotos As System.Windows.Forms.PictureBox
    Friend WithEvents memfood As System.Windows.Forms.PictureBox
    Friend WithEvents allwords As System.Windows.Forms.PictureBox
    Friend WithEvents memvehicles As System.Windows.Forms.PictureBox
    Friend WithEvents memvegetables As System.Windows.Forms.PictureBox
    Friend WithEvents memmushrooms As System.Windows.Forms.PictureBox

End Class
