''' <summary>
''' Runs a dress-up scene: five categories of pick-list images sit in a bottom frame, each with a
''' next button that mirrors or cycles its image. Clicking a shown image creates a fresh copy that
''' follows the mouse until a click outside the frame drops it, and clicking inside the frame while
''' holding a copy deletes it. LoadGfx fills m_CatAllList, m_IndexList and m_NextBtnList with one
''' entry per category, and SetupForm then builds m_PosList to match, so all four lists are
''' index-aligned and must be loaded before layout. m_ID is reused: it is the mirror flag on
''' pick-list images, the list index on the held image and the track index on the radio button. A
''' timer animates a random placed image, and the radio button cycles through music files.
''' </summary>
Public Class TeddyDesigner
    Inherits GameBaseForm

    ''' <summary>
    ''' Sprites dropped on the scene, drawn in list order so later entries appear on top; the held
    ''' sprite's m_ID must match its index here, because removal uses RemoveAt with that value.
    ''' </summary>
    Private m_PlacedImages As New List(Of SpriteClass)
    ''' <summary>
    ''' One inner list per category folder cat0 to cat4, with one sprite per first-frame image; each
    ''' folder needs at least one image, because the lists are always indexed through m_IndexList.
    ''' </summary>
    Private m_CatAllList As New List(Of List(Of SpriteClass))
    Private m_NextBtnList As New List(Of SpriteClass)

    Private m_LowFrame As New SpriteClass
    Private m_RadioBtn As New SpriteClass
    Private m_PosList As New List(Of Rectangle) 'position of each category
    ''' <summary>
    ''' Parallel to m_CatAllList: the index of the image each category currently shows, used for
    ''' drawing, hit tests and grabbing.
    ''' </summary>
    Private m_IndexList As New List(Of Integer) 'active image of each category

    Private m_MusicFiles As New List(Of String)

    Private m_PickSnd As New MMedia
    Private m_DropSnd As New MMedia
    Private m_Music As New MMedia

    ''' <summary>
    ''' Non-Nothing while a sprite follows the mouse; MouseMove and MouseClick both branch on it
    ''' first.
    ''' </summary>
    Private m_Grabbed As SpriteClass = Nothing

    Public Sub New()
        MyBase.New()
        m_GameBaseName = "teddy"
        m_GameName = "teddydesigner"
    End Sub

    Private Sub TeddyDesigner_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(m_ThemePath & "\background.png", g_WPerc, g_HPerc, Me)
        m_LowFrame.Load(AppPath() & "gfx\teddydesigner\" & m_ThemeName & "\lowframe.png", g_WPerc, g_HPerc, Me)

        Dim i As Integer
        ' Exactly five categories; this count drives the slot layout in SetupForm.
        For i = 0 To 4
            Dim lArr As New List(Of SpriteClass)
            Dim imgDir As New IO.DirectoryInfo(m_ThemePath & "\cat" & i.ToString & "\")
            ' Only files ending in 0.png are first frames; LoadFrames finds the numbered frames
            ' that follow.
            Dim imgFiles() As IO.FileInfo = imgDir.GetFiles("*0.png")
            For Each sinf As IO.FileInfo In imgFiles
                Dim lImg As New SpriteClass
                LoadFrames(sinf.FullName, lImg)
                ' The sound name is taken from the first frame's file name, so hat0.png pairs with
                ' hat0.wav in the theme's sound folder.
                lImg.LoadSound(AppPath() & "sfx\teddydesigner\" & m_ThemeName & "\" & sinf.Name.Replace(".png", ".wav"))
                lImg.m_Text = sinf.FullName

                lArr.Add(lImg)
            Next
            m_CatAllList.Add(lArr)
            m_IndexList.Add(0)

            'next btn
            Dim lBtn As New SpriteClass
            ' Frame 0 is the normal button and frame 1 the hover state that MouseMove selects.
            lBtn.Load(AppPath() & "gfx\teddydesigner\nextbtn0.png", g_WPerc, g_HPerc, Me)
            lBtn.Load(AppPath() & "gfx\teddydesigner\nextbtn1.png", g_WPerc, g_HPerc, Me)
            m_NextBtnList.Add(lBtn)
        Next

        Call LoadMascotAnim("teddybspeech")

        'radio button
        m_RadioBtn.Load(AppPath() & "gfx\buttons\radio0.png", g_WPerc, g_HPerc, Me)
        ' Three looping frames, animated only while music plays.
        m_RadioBtn.Load(AppPath() & "gfx\buttons\radio1.png", g_WPerc, g_HPerc, Me)
        m_RadioBtn.Load(AppPath() & "gfx\buttons\radio2.png", g_WPerc, g_HPerc, Me)
        m_RadioBtn.m_LoopAnim = True
        m_RadioBtn.m_RestartAnim = True

    End Sub

    'loads all frames from a sprite (if there is a filename ending in 0.png will load all frames starting with 0)
    Private Sub LoadFrames(ByVal aStartPath As String, ByRef aSprite As SpriteClass)
        aSprite.m_Text = aStartPath 'keep first filename

        Dim i As Integer
        ' Frames are loaded in number order and loading stops at the first gap: with bow0, bow1
        ' and bow2 present, three frames load and bow3 ends the loop. There are at most ten
        ' frames.
        For i = 0 To 9
            Dim lPath As String = aStartPath.Replace("0.png", i & ".png")
            If IO.File.Exists(lPath) = False Then Exit For

            aSprite.Load(lPath, g_WPerc, g_HPerc, Me)
        Next
    End Sub


    Private Sub LoadSfx()
        m_PickSnd.OpenMedia(AppPath() & "sfx\teddydesigner\pick.wav")
        m_DropSnd.OpenMedia(AppPath() & "sfx\teddydesigner\drop.wav")

        ' The radio click indexes this list by m_RadioBtn.m_ID and wraps at its count.
        m_MusicFiles.Clear()
        Dim musicDir As New IO.DirectoryInfo(AppPath() & "music\radio\")
        Dim musicFiles() As IO.FileInfo = musicDir.GetFiles("*.mp3")
        For Each sinf As IO.FileInfo In musicFiles
            m_MusicFiles.Add(sinf.FullName)
        Next
    End Sub

    Private Sub TeddyDesigner_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        m_Grabbed = Nothing
        ' The timer is stopped before the sprites are cleaned up, so a late tick cannot animate
        ' freed images.
        AnimTimer.Stop()

        m_Background.CleanUp()
        m_LowFrame.CleanUp()
        m_RadioBtn.CleanUp()
        CleanUpSpriteList(m_PlacedImages)
        For Each lList In m_CatAllList
            CleanUpSpriteList(lList)
        Next

        m_PickSnd.CloseMedia()
        m_DropSnd.CloseMedia()
        m_Music.CloseMedia()
    End Sub

    Private Sub SetupForm()
        Me.SetupCommonInterface(Me, False)
        Call ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0, g_Profile.m_NextBtn(GetMixID) <> 0, False, True)
        Call ToogleCommonExtras(False, False)

        m_Background.SetRect(Me.ClientRectangle)
        m_LowFrame.SetPos(0, Me.ClientRectangle.Height - m_LowFrame.m_Rect.Height)
        ' Puts the radio button just left of the common next button, near the top edge.
        m_RadioBtn.SetPos(m_NextBtn.m_Rect.X - m_RadioBtn.m_Rect.Width - 10 * g_WPerc, 2 * g_HPerc)
        m_PrintBtn.SetPos(m_StopBtn.m_Rect.X, m_StopBtn.m_Rect.Bottom + 10 * g_HPerc)

        'setup pick list
        Dim lSpace As Integer = Me.ClientRectangle.Width * 0.9 / m_CatAllList.Count
        Dim lSpace2 As Integer = Me.ClientRectangle.Width * 0.45 / (m_CatAllList.Count - 1)
        Dim lHeight As Integer = Me.ClientRectangle.Height * 0.12
        If lSpace < lHeight Then
            lHeight = lSpace
        Else
            lSpace = lHeight
        End If

        ' Continuing the example: 5*96 + 4*112 = 928 pixels of row width.
        Dim lTotSpace As Integer = m_CatAllList.Count * lSpace + (m_CatAllList.Count - 1) * lSpace2
        ' The row is shifted left by half a next button so that slots and buttons together look
        ' centered: (1000-928)/2 = 36 minus half the button width.
        Dim x As Integer = (Me.ClientRectangle.Width - lTotSpace) * 0.5 - m_NextBtnList(0).m_Rect.Width * 0.5
        ' This is the vertical center of the low frame; each slot is centered on it.
        Dim ly As Integer = Me.ClientRectangle.Height - m_LowFrame.m_Rect.Height * 0.5
        For i As Integer = 0 To m_CatAllList.Count - 1
            m_PosList.Add(New Rectangle(x, ly - lHeight * 0.5, lSpace, lHeight))
            x += lSpace + lSpace2
        Next

        SetupPickList()

    End Sub

    Private Sub SetupPickList()
        'setup pick list
        For i As Integer = 0 To m_CatAllList.Count - 1
            Dim lList = m_CatAllList(i)
            For Each lImg In lList
                ' Images larger than their slot are fitted into it with PlaceInRect; smaller ones
                ' keep their size and are only centered.
                If lImg.m_Rect.Width > m_PosList(i).Width Or _
                   lImg.m_Rect.Height > m_PosList(i).Height Then
                    lImg.PlaceInRect(m_PosList(i), 0, True)
                Else
                    lImg.CenterRect(m_PosList(i))
                End If
                m_NextBtnList(i).SetPos(m_PosList(i).Right + 10 * g_WPerc, m_PosList(i).Top + m_PosList(i).Height * 0.5 - m_NextBtnList(0).m_Rect.Height * 0.5)
            Next
        Next

        ' Only the low frame area is repainted; the rectangle is rounded to whole pixels for
        ' Invalidate.
        Me.Invalidate(Rectangle.Round(m_LowFrame.m_Rect))
    End Sub

    Public Overrides Sub NewGame()
        m_Grabbed = Nothing
        ' Only placed sprites are cleared. Pick-list indexes and mirror states carry over into the
        ' new game.
        CleanUpSpriteList(m_PlacedImages)

        m_IntroMusic.PlayMedia(False, False)
        ' The first animation comes after 10 s; each tick then picks a random 3–10 s interval.
        AnimTimer.Interval = 10000
        AnimTimer.Start()
        Me.Refresh()
    End Sub

    Private Sub TeddyDesigner_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If m_Grabbed IsNot Nothing Then
            ' Centers the held sprite on the cursor and returns, so hover checks are skipped while
            ' dragging.
            m_Grabbed.SetPos(e.X - m_Grabbed.m_Rect.Width * 0.5, e.Y - m_Grabbed.m_Rect.Height * 0.5)
            m_Grabbed.Invalidate()
            Return
        End If

        'check buttons
        For Each lBtn In m_NextBtnList
            ' Each button drops back to its normal frame before its own hover test.
            lBtn.SetFrame(0, True)
            If lBtn.IsUnder(e.X, e.Y, False) Then
                lBtn.SetFrame(1, True)
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next

        'check moving images
        For i As Integer = 0 To m_CatAllList.Count - 1
            Dim lList = m_CatAllList(i)
            Dim lIndex As Integer = m_IndexList(i)
            If lList(lIndex).IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next

        'check placed images
        For Each lImg As SpriteClass In m_PlacedImages
            If lImg.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next

        If m_RadioBtn.IsUnder(e.X, e.Y, False) Then
            Me.Cursor = Cursors.Hand
            Return
        End If

    End Sub

    Private Sub TeddyDesigner_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Click priority: save, print, radio, next buttons, low frame, then the scene.
        If m_SaveBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)
            SaveForm()
            ToogleInterface(True)
            Return
        End If

        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)
            PrintForm()
            ToogleInterface(True)
            Return
        End If

        If m_RadioBtn.IsUnder(e.X, e.Y, False) Then
            If m_RadioBtn.m_bActive Then
                m_RadioBtn.m_bActive = False
                m_Music.StopMedia()
                m_RadioBtn.StopAnim(True)
            Else
                m_RadioBtn.m_bActive = True
                m_RadioBtn.StartAnim(400, Me)

                ' Each switch-on advances to the next track and wraps: with 3 files, m_ID 2
                ' becomes 3, which wraps to 0.
                m_RadioBtn.m_ID += 1
                If m_RadioBtn.m_ID >= m_MusicFiles.Count Then m_RadioBtn.m_ID = 0
                m_Music.OpenMedia(m_MusicFiles(m_RadioBtn.m_ID))
                m_Music.PlayMedia(False, False)
            End If

            Return
        End If

        For i As Integer = 0 To m_NextBtnList.Count - 1
            If m_NextBtnList(i).IsUnder(e.X, e.Y, False) Then
                Dim lList = m_CatAllList(i)
                Dim lImg = lList(m_IndexList(i))
                ' For pick-list images, m_ID is the mirror state. The first click mirrors the
                ' shown image; the next click mirrors it back and moves on to the following
                ' image, wrapping to the first.
                If lImg.m_ID = 0 Then
                    lImg.m_ID = 1
                    ' Only frame 0 is mirrored here because the pick list draws only that frame.
                    ' Grabbed copies reload all frames from disk and mirror them at grab time.
                    MirrorImage(lImg.GetImage(0))
                Else
                    ' The image is mirrored back before moving on, so the image left behind is
                    ' unmirrored and matches its m_ID of 0.
                    lImg.m_ID = 0
                    MirrorImage(lImg.GetImage(0))
                    m_IndexList(i) += 1
                    If m_IndexList(i) >= lList.Count Then m_IndexList(i) = 0
                End If

                m_PickSnd.PlayMedia(False, False)
                m_LowFrame.Invalidate()
                Return
            End If
        Next

        If m_LowFrame.IsUnder(e.X, e.Y, False) Then
            If m_Grabbed Is Nothing Then
                'get image from list
                For i As Integer = 0 To m_CatAllList.Count - 1
                    Dim lList = m_CatAllList(i)
                    Dim lIndex As Integer = m_IndexList(i)
                    Dim lImg = lList(lIndex)
                    If lImg.IsUnder(e.X, e.Y, False) Then
                        ' A new sprite is loaded from disk, so the pick-list image stays untouched
                        ' and each placement can be animated and deleted on its own.
                        m_Grabbed = New SpriteClass
                        LoadFrames(lImg.m_Text, m_Grabbed)
                        If lImg.m_ID = 1 Then
                            'need to mirror the images
                            For j As Integer = 0 To m_Grabbed.GetNumFrames - 1
                                MirrorImage(m_Grabbed.GetImage(j))
                            Next
                        End If
                        m_Grabbed.LoadSound(lImg.m_Sound)
                        m_Grabbed.SetPos(e.X - m_Grabbed.m_Rect.Width * 0.5, e.Y - m_Grabbed.m_Rect.Height * 0.5)
                        ' Takes the index that Add gives on the next line, which the delete branch
                        ' relies on.
                        m_Grabbed.m_ID = m_PlacedImages.Count
                        m_Grabbed.Invalidate()
                        m_PlacedImages.Add(m_Grabbed)
                        m_PickSnd.PlayMedia(False, False)
                        Return
                    End If
                Next
            Else
                'remove from background
                Dim lIndex As Integer = m_Grabbed.m_ID
                ' Deleting relies on m_ID being the current list position; it is set both on
                ' creation and when a placed sprite is picked up.
                m_Grabbed.CleanUp()
                m_Grabbed = Nothing
                m_PlacedImages.RemoveAt(lIndex)
            End If
        Else
            If m_Grabbed Is Nothing Then
                'check placed images
                For i As Integer = 0 To m_PlacedImages.Count - 1
                    If m_PlacedImages(i).IsUnder(e.X, e.Y, False) Then
                        m_Grabbed = m_PlacedImages(i)
                        m_Grabbed.m_ID = i
                        Exit For
                    End If
                Next
            Else
                ' A sprite with its own sound plays it on drop, and one without plays the generic
                ' drop sound; only multi-frame sprites animate.
                If m_Grabbed.SoundLen() = 0 Then
                    m_DropSnd.PlayMedia(False, False)
                Else
                    m_Grabbed.PlaySound()
                End If

                If m_Grabbed.GetNumFrames > 1 Then
                    m_Grabbed.StartAnim(400, Me)
                End If

                m_Grabbed = Nothing

            End If
        End If

        Me.Refresh()
    End Sub

    Private Sub SaveForm()
        Call ToogleInterface(False)
        ' Hides the buttons and frame and lets the form repaint before the dialog and capture, so
        ' the saved image shows only the scene.
        Application.DoEvents()

        Dim lDlg As New SaveFileDialog
        Try
            ' Default name: title, theme and today's date, with the date in yyyy-MM-dd form.
            lDlg.FileName = Language.g_Title & " " & m_ThemeName & " " & Date.Today.ToString("yyyy-MM-dd")
            lDlg.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
            lDlg.CheckPathExists = True
            lDlg.Filter = "PNG(*.png)|*.png|BMP(*.bmp)|*.bmp"

            If lDlg.ShowDialog() = DialogResult.OK Then
                Dim lPrtClass As New PrintFormClass()
                Dim lImg As Bitmap = lPrtClass.GetFormImage(Me)
                ' The check is case-sensitive; any name not ending in lowercase .bmp is saved as
                ' PNG.
                If lDlg.FileName.EndsWith(".bmp") Then
                    lImg.Save(lDlg.FileName, Drawing.Imaging.ImageFormat.Bmp)
                Else
                    lImg.Save(lDlg.FileName, Drawing.Imaging.ImageFormat.Png)
                End If
                lImg.Dispose()
            End If

        Catch ex As Exception
            ' Any failure from the dialog, capture or save is shown in a message box, and the
            ' dialog is still disposed.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Error")
        Finally
            lDlg.Dispose()
        End Try

        Call ToogleInterface(True)

    End Sub

    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        Call ToogleCommonInterface(isVisible)
        m_LowFrame.m_bVisible = isVisible
        m_RadioBtn.m_bVisible = isVisible
        ' The main frame and save button stay hidden in both states.
        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False

        For Each lBtn In m_NextBtnList
            lBtn.m_bVisible = isVisible
        Next

        ' Only the currently shown image of each category is toggled; hidden pick-list images keep
        ' their flag.
        For i As Integer = 0 To m_CatAllList.Count - 1
            Dim lList = m_CatAllList(i)
            Dim lIndex As Integer = m_IndexList(i)
            Dim lImg = lList(lIndex)
            lImg.m_bVisible = isVisible
        Next

        Me.Refresh()
    End Sub

    ' Picks a random image from placed images and starts animation if any
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Picks a random start and scans forward with wrap-around for the first multi-frame
        ' sprite. With 4 placed sprites, a start of 2 and single-frame sprites at 2 and 3, it
        ' checks 2, 3, then 0. With none placed, the loop does not run.
        Dim lID As Integer = m_Rnd.Next(0, m_PlacedImages.Count)

        Dim i As Integer
        For i = 0 To m_PlacedImages.Count - 1
            Dim lImg = m_PlacedImages(lID)
            If lImg.GetNumFrames > 1 Then
                lImg.StartAnim(400, Me)
                lImg.PlaySound()
                Exit For
            Else
                lID += 1
                If lID >= m_PlacedImages.Count Then lID = 0
            End If
        Next

        ' The upper bound of Next is exclusive, so the interval falls between 3000 and 9999 ms.
        AnimTimer.Interval = m_Rnd.Next(3000, 10000)
    End Sub

    Private Sub TeddyDesigner_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Draw order sets stacking: placed sprites cover the low frame and pick list, and the next
        ' buttons and radio button stay on top.
        m_Background.Draw(e.Graphics, False)
        m_LowFrame.Draw(e.Graphics, False)

        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)

        'draw all images
        For i As Integer = 0 To m_CatAllList.Count - 1
            Dim lList = m_CatAllList(i)
            Dim lIndex As Integer = m_IndexList(i)
            Dim lImg = lList(lIndex)
            lImg.Draw(e.Graphics, False)
        Next

        For Each lImg As SpriteClass In m_PlacedImages
            lImg.Draw(e.Graphics, False)
        Next

        For Each lBtn In m_NextBtnList
            lBtn.Draw(e.Graphics, False)
        Next

        m_RadioBtn.Draw(e.Graphics, False)

    End Sub
End Class
