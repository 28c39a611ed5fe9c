' Runs a matching game: the player fills in a target picture with item images so that it matches a
' source picture. Each theme folder holds source.png, target.png and item*.png files, and a data
' text file gives X and Y for each item in the target's unscaled pixels. NewGame loads the
' graphics, reads those positions into each item's m_DataRect, and then SetupForm scales the
' pictures and calls SetupPickList. SetupPickList turns m_DataRect into on-screen drop rectangles.
' One click grabs an item that follows the mouse; the next click either snaps it into place and
' locks it, or returns it to its place in the pick row.
Imports System.IO

Public Class MakeSameImage
    Inherits GameBaseForm
    Private m_OrigImage As New SpriteClass
    Private m_TargetImage As New SpriteClass
    Private m_ImageFrame As New SpriteClass
    Private m_PickImages As New List(Of SpriteClass)
    Private m_Grabbed As SpriteClass = Nothing
    Private m_PosList As New List(Of Rectangle)
    ''' <summary>
    ''' Rectangle the grabbed item had before it was picked up, restored on a wrong drop.
    ''' </summary>
    Private m_OldPos As RectangleF

    Private m_PickSnd As New MMedia
    Private m_ShowSnd As New MMedia

    Public Sub New()
        m_GameBaseName = "puzzle"
        m_GameName = "sameimage"
    End Sub

    Private Sub TeddySameImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.LoadGfx()
        LoadSfx()
        Me.LoadMyThemeList()

        Me.NewGame()

        Me.Refresh()
    End Sub

    Private Sub LoadGfx()
        m_ImageFrame.Load(AppPath() & "gfx\sameimage\picframe.png", g_WPerc, g_HPerc, Me)

        LoadMascotAnim("speecha")
    End Sub

    Private Sub LoadSfx()
        m_PickSnd.OpenMedia(AppPath() & "sfx\sameimage\pick.wav")
    End Sub

    Private Sub LoadMyThemeList()
        ' Levels 0 to 3 map to the subfolders a to d. Every subfolder found there becomes a theme,
        ' and the theme order is shuffled.
        Dim levelNameArray() As String = {"a", "b", "c", "d"}
        Dim index As Integer = g_Profile.m_Level(Me.GetMixID)
        Dim myThemeDirs As New DirectoryInfo(AppPath() & "gfx\" & m_GameName & "\" & levelNameArray(index) & "\")
        Dim themeDirs() As DirectoryInfo = myThemeDirs.GetDirectories

        m_ThemeList.Clear()

        For Each dir As DirectoryInfo In themeDirs
            m_ThemeList.Add(dir.FullName)
        Next

        ShuffleList(m_ThemeList)
    End Sub

    Private Sub TeddySameImage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_Grabbed = Nothing

        m_OrigImage.CleanUp()
        m_TargetImage.CleanUp()
        m_ImageFrame.CleanUp()

        CleanUpSpriteList(m_PickImages)

        m_PickSnd.CloseMedia()
        m_ShowSnd.CloseMedia()
    End Sub

    Private Sub SetupForm()
        Dim centerX As Integer
        Dim centerY As Integer
        Dim space As Integer

        Me.SetupCommonInterface(Me, False)

        Me.ToogleCommonButtons(g_Profile.m_GameStopBtn(Me.GetMixID), g_Profile.m_NextBtn(Me.GetMixID), False, False)
        Me.ToogleCommonExtras(False, g_Profile.m_Mascot(Me.GetMixID))

        ' Source and target both get 60% of the client height. Their top edge is at 10% of the
        ' height, and they sit on either side of the centre with a gap of 1.5% of the width.
        centerX = Me.ClientRectangle.Width * 0.5
        centerY = Me.ClientRectangle.Height * 0.5

        space = Me.ClientRectangle.Width * 0.015

        m_OrigImage.SetHeight(Me.ClientRectangle.Height * 0.6, True)
        m_OrigImage.SetPos(centerX - m_OrigImage.m_Rect.Width - space, Me.ClientRectangle.Height * 0.1)

        m_TargetImage.SetHeight(Me.ClientRectangle.Height * 0.6, True)
        m_TargetImage.SetPos(centerX + space, m_OrigImage.m_Rect.Y)

        ' The frame is one pixel taller than the image so its edge covers the picture's border.
        m_ImageFrame.SetHeight(m_OrigImage.m_Rect.Height + 1, True)

        Me.SetupPickList()
    End Sub

    Public Overrides Sub NewGame()
        ' The order matters: positions are read only after the items exist, and SetupForm must
        ' come after them because SetupPickList converts the raw positions in place.
        Me.NextTheme()

        Me.LoadThemeGfx()
        Me.LoadThemePos()

        m_ShowSnd.OpenMedia(AppPath() & "sfx\sameimage\" & m_ThemeName & ".wav")

        Me.SetupForm()

        Me.Refresh()
    End Sub

    Private Sub LoadThemeGfx()
        m_Grabbed = Nothing
        CleanUpSpriteList(m_PickImages)

        m_OrigImage.CleanUp()
        m_TargetImage.CleanUp()

        m_OrigImage.Load(m_ThemeList(m_ThemeIndex) & "\source.png", g_WPerc, g_HPerc, Me)
        ' These fixed positions are replaced by SetupForm's layout.
        m_OrigImage.SetPos(240, 230) ' original is 1024x768

        m_TargetImage.Load(m_ThemeList(m_ThemeIndex) & "\target.png", g_WPerc, g_HPerc, Me)
        m_TargetImage.SetPos(920, 230)

        ' Move parts ready for this to work
        Dim themeDir As New DirectoryInfo(m_ThemeList(m_ThemeIndex) & "\")
        Dim itemFiles() As FileInfo

        itemFiles = themeDir.GetFiles("item*.png")
        ' Sorting by name makes each item's m_ID and its line pair in the data file follow name
        ' order. Ordinal order puts item10 before item2, so with item1, item2 and item10 the data
        ' lines run item1, item10, item2.
        Array.Sort(itemFiles, Function(x, y) StringComparer.OrdinalIgnoreCase.Compare(x.Name, y.Name))

        Dim i As Integer = 0

        For Each file As FileInfo In itemFiles
            Dim part As New SpriteClass

            part.Load(file.FullName, g_WPerc, g_HPerc, Me)
            part.m_bActive = True
            part.m_ID = i
            m_PickImages.Add(part)

            i += 1
        Next
    End Sub

    Private Sub LoadThemePos()
        Dim myFile As String = AppPath() & "data\sameimage\" & m_ThemeName & ".txt"
        Dim myStream As StreamReader = Nothing

        Try
            myStream = New StreamReader(myFile)

            ' Each item takes two lines, first X then Y, converted implicitly from the text. If
            ' anything throws, such as a missing file, a message box is shown and any items not
            ' yet read keep their earlier values.
            For Each image As SpriteClass In m_PickImages
                image.m_DataRect.X = myStream.ReadLine()
                image.m_DataRect.Y = myStream.ReadLine()
            Next

            myStream.Close()
            myStream.Dispose()
            myStream = Nothing
        Catch ex As Exception
            If myStream IsNot Nothing Then myStream.Dispose()
            MsgBox("LoadThemePos failed: " & ex.Message, MsgBoxStyle.Critical, Title:=Language.g_Title)
        End Try
    End Sub

    Private Sub SetupPickList()
        Dim iAllW As Integer = 0
        Dim iSpace As Integer = Me.ClientRectangle.Width * 0.05
        Dim iStartX As Integer
        Dim iY As Integer

        ' use the height of the target to scale the other image(s).
        Dim fScale As Single = m_TargetImage.m_Rect.Height / m_TargetImage.m_OrigH

        For Each image As SpriteClass In m_PickImages
            image.SetHeight(image.m_OrigH * fScale, True)

            iAllW += image.m_Rect.Width
        Next

        iAllW += (m_PickImages.Count - 1) * iSpace

        ' The row, including the 5%-of-width gaps, is centred horizontally, and each item's
        ' vertical centre sits at 85% of the height.
        iStartX = Me.ClientRectangle.Width * 0.5 - iAllW * 0.5
        iY = Me.ClientRectangle.Height * 0.85

        For Each image As SpriteClass In m_PickImages
            image.SetPos(iStartX, iY - image.m_Rect.Height * 0.5)

            ' The drop zone takes the item's displayed size.
            image.m_DataRect.Width = image.m_Rect.Width
            image.m_DataRect.Height = image.m_Rect.Height

            ' Converts the stored target-image coordinate to screen space: X = X*fScale + target
            ' left. With fScale 0.92 and X 100, that is 92 plus the target's X. The conversion is
            ' in place, so it must happen only once per loaded position.
            image.m_DataRect.X = image.m_DataRect.X * fScale
            image.m_DataRect.X += m_TargetImage.m_Rect.X

            image.m_DataRect.Y = image.m_DataRect.Y * fScale
            image.m_DataRect.Y += m_TargetImage.m_Rect.Y

            iStartX += image.m_Rect.Width + iSpace
        Next

        Me.Refresh()
    End Sub

    Private Sub TeddySameImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Not m_Grabbed Is Nothing Then
            ' A grabbed item is kept centred on the cursor.
            m_Grabbed.SetPos(e.X - m_Grabbed.m_Rect.Width * 0.5, e.Y - m_Grabbed.m_Rect.Height * 0.5)
            m_Grabbed.Invalidate()
        Else
            For Each image As SpriteClass In m_PickImages
                If image.IsUnder(e.X, e.Y, False) And image.m_bActive Then
                    Me.Cursor = Cursors.Hand

                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub TeddySameImage_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If m_Grabbed Is Nothing Then
            For Each image As SpriteClass In m_PickImages
                If image.IsUnder(e.X, e.Y, False) And image.m_bActive Then
                    m_PickSnd.PlayMedia(False, False)

                    m_Grabbed = image
                    m_OldPos = m_Grabbed.m_Rect

                    m_Grabbed.SetPos(e.X - m_Grabbed.m_Rect.Width * 0.5, e.Y - m_Grabbed.m_Rect.Height * 0.5)

                    Exit For
                End If
            Next
        Else
            ' The drop counts when the cursor point lies inside the item's drop rectangle; the
            ' item's own bounds are not tested. A correct drop snaps the item to the rectangle's
            ' corner and locks it.
            If m_Grabbed.m_DataRect.Contains(e.X, e.Y) Then
                m_CorrectSnd.PlayMedia(False, False)

                m_Grabbed.SetPos(m_Grabbed.m_DataRect.X, m_Grabbed.m_DataRect.Y)

                m_Grabbed.m_bActive = False

                Me.CheckIfGameOver()
            Else
                m_WrongSnd.PlayMedia(False, False)

                m_Grabbed.SetPos(m_OldPos.X, m_OldPos.Y)
            End If

            m_Grabbed = Nothing
        End If

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The round ends once no item is still active, that is, every item has been dropped correctly.
    ''' </summary>
    Private Sub CheckIfGameOver()
        Dim bGameOver As Boolean = True

        For Each image As SpriteClass In m_PickImages
            If image.m_bActive Then
                bGameOver = False

                Exit For
            End If
        Next

        If bGameOver Then
            NewGameTimer.Tag = 1
            NewGameTimer.Start()
        End If
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' One-shot: it only hands control on to NewGameTimer.
        AnimTimer.Stop()

        Me.NewGameTimer.Start()
    End Sub

    Private Sub TeddySameImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.Clear(Color.FromArgb(188, 244, 190))

        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)

        m_OrigImage.Draw(e.Graphics, False)
        ' The same frame sprite is drawn over both the source and the target picture.
        m_ImageFrame.DrawAt(e.Graphics, m_OrigImage.m_Rect)
        m_TargetImage.Draw(e.Graphics, False)
        m_ImageFrame.DrawAt(e.Graphics, m_TargetImage.m_Rect)

        For Each image As SpriteClass In m_PickImages
            image.Draw(e.Graphics, False)
        Next
    End Sub

End Class
