' A dress-up game form: the player clicks clothing choices in a grid on the left to put them on a
' teddy on the right, and clicks worn pieces to take them off. It can also switch into a mode for
' picking a picture background. On load, sprite lists are filled from image folders, and then
' SetupForm lays out the pick grid and the bands on the teddy where clothes land. The per-category
' collections m_AllLists, m_PlacedImages, m_PartIndexList, m_TypeSourceList and m_TypeDestList are
' all indexed by the DressPart values. Click handling changes this state and calls Refresh, and
' Paint redraws everything from it, with m_DressMode choosing between a plain colour and the
' picture background.
Imports System.IO

Public Class TeddyDress
    Inherits GameBaseForm

    'Fields
    Private Enum DressPart As Integer
        ''' <summary>
        ''' Values double as indexes into the per-category lists; BACKGROUNDS (5) indexes only
        ''' m_TypeSourceList, whose sixth cell holds the background frame.
        ''' </summary>
        HEAD
        EYE
        BODY
        LEGS
        FEET
        BACKGROUNDS
    End Enum

    ''' <summary>
    ''' Fills the form in dress mode instead of the picture background.
    ''' </summary>
    Private m_BgColor As Color = Color.LightBlue
    Private m_BgFrame As New SpriteClass
    ''' <summary>
    ''' Holds two frames, which the Next button steps through with NextFrame.
    ''' </summary>
    Private m_Teddy As New SpriteClass
    Private m_HeadImages As New List(Of SpriteClass)
    Private m_EyeImages As New List(Of SpriteClass)
    Private m_BodyImages As New List(Of SpriteClass)
    Private m_LegsImages As New List(Of SpriteClass)
    Private m_FeetImages As New List(Of SpriteClass)
    Private m_SmallBgImages As New List(Of SpriteClass)
    ''' <summary>
    ''' Filled in Load in DressPart order, so list i belongs to category i everywhere else.
    ''' </summary>
    Private m_AllLists As New List(Of List(Of SpriteClass))

    ''' <summary>
    ''' One sprite per category for the worn item; m_Text holds its source path, and an empty string
    ''' means nothing is worn.
    ''' </summary>
    Private m_PlacedImages As New List(Of SpriteClass)
    ''' <summary>
    ''' The index of the pick choice currently shown for each category, starting at 0 to match
    ''' SetupPickList in Load.
    ''' </summary>
    Private m_PartIndexList As New List(Of Integer)
    ''' <summary>
    ''' Six grid cells: five clothing categories plus the background frame cell.
    ''' </summary>
    Private m_TypeSourceList As New List(Of Rectangle)
    ''' <summary>
    ''' Five bands on the teddy, one per clothing category, in DressPart order.
    ''' </summary>
    Private m_TypeDestList As New List(Of Rectangle)
    Private m_SourceRect As New Rectangle
    Private m_TargetRect As New Rectangle

    Private m_BgList As New List(Of String)
    Private m_BgIndex As Integer = 0
    ''' <summary>
    ''' True shows the pick grid on a plain colour; False shows the picture background and its
    ''' thumbnails.
    ''' </summary>
    Private m_DressMode As Boolean = True

    Private m_RadioBtn As New SpriteClass

    Private m_SndFiles As New List(Of String)
    Private m_MusicFiles As New List(Of String)
    Private m_DressSnd As New MMedia
    Private m_Music As New MMedia

    Sub New()
        m_GameBaseName = "teddy"
        m_GameName = "teddydress"
    End Sub

    Private Sub TeddyDress_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Must run before the lists are added and set up below, because LoadGfx fills them.
        LoadGfx()
        LoadSfx()

        m_AllLists.Add(m_HeadImages)
        m_AllLists.Add(m_EyeImages)
        m_AllLists.Add(m_BodyImages)
        m_AllLists.Add(m_LegsImages)
        m_AllLists.Add(m_FeetImages)
        ' Shows only the first choice of each category, in step with m_PartIndexList starting at
        ' 0.
        For i As Integer = 0 To 4
            SetupPickList(m_AllLists(i), 0)
        Next

        ' Layout needs the loaded sprites' sizes, so it comes after loading.
        SetupForm()
        NewGame()
        Me.Refresh()

    End Sub

    Private Sub LoadGfx()

        'Just get something there
        m_Teddy.Load(AppPath() + "gfx\teddydress\teddy01.png", g_WPerc, g_HPerc, Me)
        ' The second Load gives the teddy the extra frame that the Next button advances to.
        m_Teddy.Load(AppPath() + "gfx\teddydress\teddy02.png", g_WPerc, g_HPerc, Me)

        LoadGfxList("gfx\teddydress\clothes", "head", m_HeadImages)
        LoadGfxList("gfx\teddydress\clothes", "eyes", m_EyeImages)
        LoadGfxList("gfx\teddydress\clothes", "body", m_BodyImages)
        LoadGfxList("gfx\teddydress\clothes", "legs", m_LegsImages)
        LoadGfxList("gfx\teddydress\clothes", "feet", m_FeetImages)

        ' One empty worn sprite per category, so AddDressPart and the remove loop can index them
        ' by category.
        For i As Integer = 0 To 4
            Dim sprite As New SpriteClass
            m_PlacedImages.Add(sprite)
        Next

        For i As Integer = 0 To 4
            m_PartIndexList.Add(0)
        Next

        LoadGfxList("gfx\teddydress\backgrounds\small", "bg", m_SmallBgImages)
        For Each sprite As SpriteClass In m_SmallBgImages
            sprite.SetBorder(Color.White, 2)
        Next

        ' Full-size backgrounds are sorted by name so that thumbnail i pairs with m_BgList(i) when
        ' the click handler loads it; the pairing depends on both folders sorting into the same
        ' order.
        Dim dir As New DirectoryInfo(AppPath() + "gfx\teddydress\backgrounds")
        Dim info As FileInfo
        Dim infos() As FileInfo = dir.GetFiles("*.png")
        Array.Sort(infos, Function(x, y) String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase))
        For Each info In infos
            m_BgList.Add(info.FullName)
        Next

        m_Background.Load(AppPath() + "gfx\teddydress\backgrounds\bg01.png", g_WPerc, g_HPerc, Me)
        m_BgFrame.Load(AppPath() + "gfx\teddydress\bgframe.png", g_WPerc, g_HPerc, Me)

        'Setup the radio
        m_RadioBtn.Load(AppPath() + "gfx\buttons\radio0.png", g_WPerc, g_HPerc, Me)
        m_RadioBtn.Load(AppPath() + "gfx\buttons\radio1.png", g_WPerc, g_HPerc, Me)
        m_RadioBtn.Load(AppPath() + "gfx\buttons\radio2.png", g_WPerc, g_HPerc, Me)
        ' While active, the radio keeps cycling its three frames.
        m_RadioBtn.m_LoopAnim = True
        m_RadioBtn.m_RestartAnim = True

    End Sub

    ''' <summary>
    ''' Clears the list, then loads every PNG whose name starts with aTypeStr, sorted
    ''' case-insensitively for a stable order. The file path is kept in m_Text so that AddDressPart
    ''' can load its own copy for the worn sprite.
    ''' </summary>
    Private Sub LoadGfxList(ByVal aPathStr As String, ByVal aTypeStr As String, ByRef aList As List(Of SpriteClass))

        CleanUpSpriteList(aList)

        Dim dir As New DirectoryInfo(AppPath() + aPathStr)
        Dim info As FileInfo
        Dim infos() As FileInfo = dir.GetFiles(aTypeStr + "*.png")
        Array.Sort(infos, Function(x, y) String.Compare(x.Name, y.Name, StringComparison.OrdinalIgnoreCase))
        For Each info In infos
            Dim sprite As New SpriteClass
            sprite.Load(info.FullName, g_WPerc, g_HPerc, Me)
            sprite.m_Text = info.FullName
            aList.Add(sprite)
        Next

    End Sub

    ''' <summary>
    ''' Collects sound and music paths in the order GetFiles returns them, without sorting.
    ''' </summary>
    Private Sub LoadSfx()

        m_SndFiles.Clear()
        Dim dir As New DirectoryInfo(AppPath() + "sfx\teddydress\")
        Dim info As FileInfo
        Dim infos() As FileInfo = dir.GetFiles("*.wav")
        For Each info In infos
            m_SndFiles.Add(info.FullName)
        Next

        m_MusicFiles.Clear()
        Dim mdir As New DirectoryInfo(AppPath() + "music\radio\")
        Dim minfo As FileInfo
        Dim minfos() As FileInfo = mdir.GetFiles("*.mp3")
        For Each minfo In minfos
            m_MusicFiles.Add(minfo.FullName)
        Next

        ' Opens a track ahead of time; a click on the radio reopens m_Music with the file chosen
        ' by m_RadioBtn.m_ID.
        m_Music.OpenMedia(AppPath() + "music\radio\radio0.mp3")

    End Sub

    ''' <summary>
    ''' Releases every sprite's images and both media players when the form goes away.
    ''' </summary>
    Private Sub TeddyDress_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed

        m_Background.CleanUp()
        m_BgFrame.CleanUp()
        m_Teddy.CleanUp()
        m_RadioBtn.CleanUp()

        CleanUpSpriteList(m_HeadImages)
        CleanUpSpriteList(m_EyeImages)
        CleanUpSpriteList(m_BodyImages)
        CleanUpSpriteList(m_LegsImages)
        CleanUpSpriteList(m_FeetImages)
        CleanUpSpriteList(m_SmallBgImages)
        CleanUpSpriteList(m_PlacedImages)

        m_DressSnd.CloseMedia()
        m_Music.CloseMedia()

    End Sub

    Private Sub SetupForm()

        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, True)
        ToogleCommonExtras(False, False)
        m_Background.SetRect(Me.ClientRectangle)

        ' Pick area example for a 1000x800 client: height 640, width 450, at (100,80).
        m_SourceRect = Me.ClientRectangle
        m_SourceRect.Height *= 0.8
        m_SourceRect.Width *= 0.45
        m_SourceRect.X = Me.ClientRectangle.Width * 0.1
        m_SourceRect.Y = Me.ClientRectangle.Height * 0.1

        ' Target keeps width 450 but gets height 720 at (600,40); the teddy is moved to its corner
        ' before SetupDestPos reads the teddy's rectangle.
        m_TargetRect = m_SourceRect
        m_TargetRect.Height = Me.ClientRectangle.Height * 0.9
        m_TargetRect.X = Me.ClientRectangle.Width * 0.6
        m_TargetRect.Y = Me.ClientRectangle.Height * 0.05
        m_Teddy.m_Rect.Location = m_TargetRect.Location

        'Radio Button - middle
        m_RadioBtn.SetPos(CInt(m_NextBtn.m_Rect.X - m_RadioBtn.m_Rect.Width - (20 * g_WPerc)), CInt(m_NextBtn.GetMiddleY() - m_RadioBtn.m_Rect.Height * 0.5))

        ' SetupDestPos depends on the teddy position set above, and SetupSourcePos must run before
        ' the frame below reads cell BACKGROUNDS.
        SetupDestPos()
        SetupSourcePos()
        ' The frame is 60% of the sixth cell's width and is centred in that cell.
        m_BgFrame.SetWidth(CInt(m_TypeSourceList(DressPart.BACKGROUNDS).Width * 0.6), True)
        m_BgFrame.CenterRect(m_TypeSourceList(DressPart.BACKGROUNDS))

        ' Thumbnails are scaled to 70% of m_ILowHeight and centred as one row. For example, three
        ' 100-wide thumbnails with g_WPerc 1 give 300 + 2*40 = 380, so on a 1000-wide form the row
        ' starts at x 310.
        Dim width As Integer = 0
        For Each sprite As SpriteClass In m_SmallBgImages
            sprite.SetHeight(CInt(m_ILowHeight * 0.7), True)
            width += sprite.m_Rect.Width
        Next
        width += (m_SmallBgImages.Count - 1) * 40 * g_WPerc
        Dim posX As Integer = CInt(Me.ClientRectangle.Width * 0.5 - width * 0.5)
        Dim posY As Integer = CInt(Me.ClientRectangle.Height - m_ILowHeight * 0.8)
        For Each sprite As SpriteClass In m_SmallBgImages
            sprite.SetPos(posX, posY)
            posX += sprite.m_Rect.Width + (40 * g_WPerc)
        Next

    End Sub

    ''' <summary>
    ''' Splits m_SourceRect into a grid of two columns and three rows, filled left to right and then
    ''' down. With 450x640 at (100,80), each cell is 225x213; cell 1 is at (325,80), cell 2 at
    ''' (100,293), and cell 5 (BACKGROUNDS) at (325,506).
    ''' </summary>
    Private Sub SetupSourcePos()

        m_TypeSourceList.Clear()

        Dim posX As Integer = m_SourceRect.X
        Dim posY As Integer = m_SourceRect.Y
        Dim width As Integer = CInt(m_SourceRect.Width * 0.5)
        Dim height As Integer = CInt(m_SourceRect.Height / 3)
        Dim idx As Integer = 0
        For i As Integer = 1 To 6
            m_TypeSourceList.Add(New Rectangle(posX, posY, width, height))
            posX += width
            If (i Mod 2) = 0 Then
                posY += height
                posX = m_SourceRect.X
            End If
        Next

        'Center each image
        For t As Integer = 0 To 4
            For Each sprite As SpriteClass In m_AllLists(t)
                sprite.CenterRect(m_TypeSourceList(t))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Band offsets are in the teddy image's original pixel rows, scaled by the ratio of drawn
    ''' height to original height. For example, hperc 0.4 puts the legs band at posY+168 with height
    ''' 106. Bands overlap; head covers rows 0 to 190 and eyes start at 55. Entries are appended in
    ''' DressPart order, and AddDressPart reads only their Location.
    ''' </summary>
    Private Sub SetupDestPos()

        Dim posX As Integer = CInt(m_Teddy.m_Rect.X)
        Dim posY As Integer = CInt(m_Teddy.m_Rect.Y)
        Dim width As Integer = CInt(m_Teddy.m_Rect.Width)
        Dim hperc As Single
        hperc = CSng(m_Teddy.m_Rect.Height / m_Teddy.m_OrigH)
        m_TypeDestList.Add(New Rectangle(posX, CInt(posY + (0 * hperc)), width, CInt(190 * hperc)))
        m_TypeDestList.Add(New Rectangle(posX, CInt(posY + (55 * hperc)), width, CInt(200 * hperc)))
        m_TypeDestList.Add(New Rectangle(posX, CInt(posY + (240 * hperc)), width, CInt(260 * hperc)))
        m_TypeDestList.Add(New Rectangle(posX, CInt(posY + (420 * hperc)), width, CInt(265 * hperc)))
        m_TypeDestList.Add(New Rectangle(posX, CInt(posY + (635 * hperc)), width, CInt(125 * hperc)))

    End Sub

    ''' <summary>
    ''' Makes only the item at aSelIndex visible; an out-of-range index hides all, and an empty list
    ''' does nothing.
    ''' </summary>
    Private Sub SetupPickList(ByRef aList As List(Of SpriteClass), ByVal aSelIndex As Integer)

        For i As Integer = 0 To aList.Count - 1
            If i = aSelIndex Then
                aList(i).m_bVisible = True
            Else
                aList(i).m_bVisible = False
            End If
        Next

    End Sub

    ''' <summary>
    ''' Empties every worn sprite; clearing m_Text lets AddDressPart accept any item again.
    ''' </summary>
    Public Overrides Sub NewGame()

        For Each sprite As SpriteClass In m_PlacedImages
            sprite.CleanBitmaps()
            sprite.m_Text = ""
        Next

        Me.Refresh()

    End Sub

    Private Sub PlayRndDressSound()

        ' Without sound files the call is silent; Random.Next excludes the upper bound, so any
        ' index is valid.
        If m_SndFiles.Count = 0 Then Return

        Dim sndFile As String = m_SndFiles(m_Rnd.Next(0, m_SndFiles.Count))
        m_DressSnd.OpenMedia(sndFile)
        m_DressSnd.PlayMedia(False, False)

    End Sub

    ''' <summary>
    ''' Shows a hand cursor over anything clickable, checking groups in turn and stopping at the
    ''' first hit.
    ''' </summary>
    Private Sub TeddyDress_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        For Each actList As List(Of SpriteClass) In m_AllLists
            For Each sprite As SpriteClass In actList
                If sprite.IsUnder(e.X, e.Y, False) Then
                    Me.Cursor = Cursors.Hand
                    Exit Sub
                End If
            Next
        Next

        For Each sprite As SpriteClass In m_PlacedImages
            If sprite IsNot Nothing Then
                If sprite.IsUnder(e.X, e.Y, False) Then
                    Me.Cursor = Cursors.Hand
                    Exit Sub
                End If
            End If
        Next

        If m_BgFrame.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
            Exit Sub
        End If

        For Each sprite As SpriteClass In m_SmallBgImages
            If sprite.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Exit Sub
            End If
        Next

        'Checks the radio
        If m_RadioBtn.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Checks targets in priority order, and the first hit ends handling. Save and print run with
    ''' the interface hidden so that the buttons are left out of the image.
    ''' </summary>
    Private Sub TeddyDress_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If m_SaveBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)
            SaveForm()
            ToogleInterface(True)
            Exit Sub
        End If

        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)
            PrintForm()
            ToogleInterface(True)
            Exit Sub
        End If

        ' Next strips the teddy, returns to dress mode and moves the teddy to its other frame.
        If m_NextBtn.IsUnder(e.X, e.Y, False) Then
            For Each sprite As SpriteClass In m_PlacedImages
                sprite.CleanBitmaps()
                sprite.m_Text = ""
            Next
            m_DressMode = True
            m_Teddy.NextFrame(True, True)
            Exit Sub
        End If

        'Check the radio
        If m_RadioBtn.IsUnder(e.X, e.Y, False) Then
            ' Toggles the radio. Switching it on advances to the next track and wraps: with 3
            ' files, m_ID goes 2 → 3 → 0.
            If m_RadioBtn.m_bActive Then
                m_RadioBtn.m_bActive = False
                m_Music.StopMedia()
                m_RadioBtn.StopAnim(True)
                Exit Sub
            Else
                m_RadioBtn.m_bActive = True
                m_RadioBtn.StartAnim(400, Me)
                m_RadioBtn.m_ID += 1
                If m_RadioBtn.m_ID >= m_MusicFiles.Count Then
                    m_RadioBtn.m_ID = 0
                End If
                m_Music.OpenMedia(m_MusicFiles(m_RadioBtn.m_ID))
                m_Music.PlayMedia(False, False)
                Exit Sub
            End If
        End If

        'Add 'wear' objects first
        If m_DressMode Then
            For i As Integer = 0 To m_AllLists.Count - 1
                For Each sprite As SpriteClass In m_AllLists(i)
                    If sprite.IsUnder(e.X, e.Y, False) Then
                        PlayRndDressSound()
                        AddDressPart(i, sprite.m_Text)
                        ' After wearing an item, the cell moves to the next choice, so repeated
                        ' clicks on one cell cycle through a category.
                        NextPart(m_AllLists(i), i)
                        Me.Refresh()
                        Exit Sub
                    End If
                Next
            Next
        End If

        'Remove 'wear' objects
        For Each sprite As SpriteClass In m_PlacedImages
            If sprite.IsUnder(e.X, e.Y, False) Then
                Dim pixel As Color = sprite.GetPixelColor(e.X - sprite.m_Rect.X, e.Y - sprite.m_Rect.Y)
                Dim background As Color = Color.FromArgb(0, 0, 0, 0)
                If pixel.A = 0 And pixel.R = 0 And pixel.G = 0 And pixel.B = 0 Then Continue For
                PlayRndDressSound()
                sprite.CleanBitmaps()
                sprite.m_Text = ""
                sprite.m_bVisible = False
                ' Repaints only the removed sprite's area; Exit Sub skips the full Refresh at the
                ' end.
                Me.Invalidate(Rectangle.Round(sprite.m_Rect))
                Exit Sub
            End If
        Next

        'Move through the backgrounds
        For i As Integer = 0 To m_SmallBgImages.Count - 1
            If m_SmallBgImages(i).IsUnder(e.X, e.Y, False) Then
                PlayRndDressSound()
                If i = m_SmallBgImages.Count - 1 Then
                    m_DressMode = True
                Else
                    m_Background.CleanUp()
                    m_Background.Load(m_BgList(i), g_WPerc, g_HPerc, Me)
                    m_Background.SetRect(Me.ClientRectangle)
                End If
                Exit For
            End If
        Next

        ' Clicking the frame switches to background mode, where thumbnails and the picture
        ' background are drawn.
        If m_BgFrame.IsUnder(e.X, e.Y, False) Then
            PlayRndDressSound()
            m_DressMode = False
        End If
        Me.Refresh()

    End Sub

    Private Sub AddDressPart(ByVal aType As Integer, ByVal aPath As String)

        ' Clicking the item already worn does not reload it.
        If m_PlacedImages(aType).m_Text = aPath Then Exit Sub

        m_PlacedImages(aType).CleanUp()
        m_PlacedImages(aType).m_bVisible = True
        ' Loads a separate copy from the path, so the worn sprite keeps its own bitmap at
        ' g_WPerc/g_HPerc scale and sits at the band's top-left.
        m_PlacedImages(aType).Load(aPath, g_WPerc, g_HPerc, Me)
        m_PlacedImages(aType).m_Rect.Location = m_TypeDestList(aType).Location
        m_PlacedImages(aType).m_Text = aPath

    End Sub

    ''' <summary>
    ''' Hides the current choice and shows the next, wrapping: with 4 heads, index 3 → 4 → 0. The
    ''' count comes from m_AllLists(aType), which the click handler passes as aList.
    ''' </summary>
    Private Sub NextPart(ByRef aList As List(Of SpriteClass), ByVal aType As Integer)

        aList(m_PartIndexList(aType)).m_bVisible = False
        m_PartIndexList(aType) += 1
        If m_PartIndexList(aType) >= m_AllLists(aType).Count Then
            m_PartIndexList(aType) = 0
        End If
        aList(m_PartIndexList(aType)).m_bVisible = True

    End Sub

    Private Sub SaveForm()

        ToogleInterface(False)
        Application.DoEvents()

        Dim dia As New SaveFileDialog
        Try
            ' The suggested name is the title plus today's date.
            dia.FileName = Language.g_Title + " " + Date.Today.ToString("yyyy-MM-dd")
            dia.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            dia.CheckPathExists = True
            dia.Filter = "PNG(*.png)|*.png|BMP(*.bmp)|*.bmp"
            If dia.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim image As Bitmap
                Dim print As New PrintFormClass
                ' The form is repainted first, so the dialog just closed is not in the picture.
                Me.Refresh()
                image = print.GetFormImage(Me)
                ' The extension test is case-sensitive; any name not ending in ".bmp" is saved as
                ' PNG.
                If dia.FileName.EndsWith(".bmp") Then
                    image.Save(dia.FileName, Imaging.ImageFormat.Bmp)
                Else
                    image.Save(dia.FileName, Imaging.ImageFormat.Png)
                End If
                image.Dispose()
            End If
        Catch ex As Exception
            ' Any failure in the dialog or save is shown to the player, and the dialog is still
            ' disposed in Finally.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
        Finally
            dia.Dispose()
        End Try

        ToogleInterface(True)

    End Sub

    ''' <summary>
    ''' Hides or shows the common buttons and the radio together; the main frame stays hidden
    ''' whichever way isVisible goes.
    ''' </summary>
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        ToogleCommonInterface(isVisible)
        m_MainFrame.m_bVisible = False
        m_RadioBtn.m_bVisible = isVisible
        Me.Refresh()
    End Sub

    Private Sub TeddyDress_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        ' Draws back to front: backdrop, frame and buttons, teddy, pick choices, worn clothes,
        ' thumbnails, and the radio last.
        If m_DressMode Then
            e.Graphics.Clear(m_BgColor)
        Else
            m_Background.Draw(e.Graphics, False)
        End If
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        m_Teddy.Draw(e.Graphics, False)

        If m_DressMode Then
            ' In dress mode, each category draws only the choice at its m_PartIndexList index.
            m_HeadImages(m_PartIndexList(DressPart.HEAD)).Draw(e.Graphics, False)
            m_EyeImages(m_PartIndexList(DressPart.EYE)).Draw(e.Graphics, False)
            m_BodyImages(m_PartIndexList(DressPart.BODY)).Draw(e.Graphics, False)
            m_LegsImages(m_PartIndexList(DressPart.LEGS)).Draw(e.Graphics, False)
            m_FeetImages(m_PartIndexList(DressPart.FEET)).Draw(e.Graphics, False)

            m_BgFrame.Draw(e.Graphics, False)
        End If

        ' Worn clothes are drawn after the pick grid and teddy so they cover both.
        For Each obj As SpriteClass In m_PlacedImages
            If obj IsNot Nothing Then obj.Draw(e.Graphics, False)
        Next

        If Not m_DressMode Then
            For Each sprite As SpriteClass In m_SmallBgImages
                sprite.Draw(e.Graphics, False)
            Next
        End If

        m_RadioBtn.Draw(e.Graphics, False)

    End Sub

End Class
