''' <summary>
''' Runs a sorting game in which items drawn from several theme folders must be dropped on the box
''' for their folder. The form's Load event runs LoadGfx, LoadSfx and SetupForm, then NewGame, which
''' rebuilds the box and item sprites in LoadThemeGfx and lays them out in SetupTheme and
''' SetupImages. A click with nothing held picks up the item under the pointer; the next click drops
''' it. The drop counts as correct when the item's m_Text equals the box's m_Text, since both hold
''' the folder name. A correct item is hidden and the row is re-laid out; any other drop sends it
''' back to m_OldPos, and NewGameTimer starts once no item is visible.
''' </summary>
Public Class TeddySort
    Inherits GameBaseForm

    Private m_LowFrame As SpriteClass = New SpriteClass
    Private m_Images As List(Of SpriteClass) = New List(Of SpriteClass)
    Private m_Boxes As List(Of SpriteClass) = New List(Of SpriteClass)
    Private m_BoxNameList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' The item being carried, or Nothing; the click handler chooses between picking up and
    ''' dropping by testing this.
    ''' </summary>
    Private m_Grabbed As SpriteClass = Nothing
    ''' <summary>
    ''' The carried item's rectangle at pickup, restored when the drop misses or hits the wrong box.
    ''' </summary>
    Private m_OldPos As RectangleF
    ''' <summary>
    ''' SetupTheme also reads this to choose the kitchen box frames, so it must equal the number of
    ''' sprites in m_Boxes.
    ''' </summary>
    Private m_NumBoxes As Integer = 2
    Private m_PickupSnd As MMedia = New MMedia


    Sub New()
        MyBase.New()
        m_GameBaseName = "teddy"
        m_GameName = "teddysort"
    End Sub
    
    'form load
    Private Sub TeddySort_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadGfx()
        LoadSfx()
       
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadThemeGfx()

        CleanUpSpriteList(m_Boxes)
        CleanUpSpriteList(m_Images)

        Dim NumImages As Integer = 3
        'DIFFICULTY HANDLING
        Select Case g_Profile.m_Level(GetMixID())
            Case 0
                m_NumBoxes = 2
                NumImages = 3
            Case 1
                m_NumBoxes = 2
                NumImages = 4
            Case 2
                m_NumBoxes = 3
                NumImages = 3
            Case Else
                m_NumBoxes = m_Rnd.Next(2, 4)
                NumImages = m_Rnd.Next(2, 5)
        End Select

        Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Me.m_ThemePath & "\")
        Dim diar1 As System.IO.DirectoryInfo() = di.GetDirectories()
        ' Picks a random starting folder between 0 and the last index.
        Dim index As Integer = m_Rnd.Next(0, UBound(diar1) + 1)
        Dim ListImages As List(Of String)
        Dim sprImages As SpriteClass

        'get boxes
#Region "boxes"
        ' Each box takes the next folder after the previous one and wraps at the end. For example,
        ' with 4 folders, a start of 3 and 3 boxes, the folders used are 3, 0 and 1.
        For i As Integer = 1 To m_NumBoxes
            Dim sprBox As New SpriteClass
            ' Kitchen boxes hold three frames in one sprite, and SetupTheme later chooses which
            ' frame each box shows.
            If m_ThemeName = "kitchen" Then
                sprBox.Load(diar1(index).FullName & "\box0.png", g_WPerc, g_HPerc, Me)
                sprBox.Load(diar1(index).FullName & "\box1.png", g_WPerc, g_HPerc, Me)
                sprBox.Load(diar1(index).FullName & "\box2.png", g_WPerc, g_HPerc, Me)
            Else
                sprBox.Load(diar1(index).FullName & "\box.png", g_WPerc, g_HPerc, Me)
            End If
            ' The folder name is the key that DropGrabbed compares against each item's m_Text.
            sprBox.m_Text = diar1(index).Name
            m_Boxes.Add(sprBox)

            Dim FI As System.IO.FileInfo() = _
                diar1(index).GetFiles("item*.png")
            ListImages = New List(Of String)
            'add items for the box
            For Each File As System.IO.FileInfo In FI
                ListImages.Add(File.FullName)
            Next

            ' Shuffling first makes the first NumImages files a random subset; a folder with fewer
            ' files gives fewer items.
            ShuffleList(Of String)(ListImages)

            Dim ctr As Integer = 0
            For Each NewPath As String In ListImages
                sprImages = New SpriteClass
                sprImages.Load(NewPath, g_WPerc, g_HPerc, Me)
                sprImages.m_Text = diar1(index).Name
                sprImages.m_bActive = True
                m_Images.Add(sprImages)
                ctr += 1
                If ctr = NumImages Then
                    Exit For
                End If
            Next

            index += 1
            If index > UBound(diar1) Then
                index = 0
            End If
        Next
#End Region
        ' Mixes items from all boxes so the bottom row is not grouped by box.
        ShuffleList(Of SpriteClass)(m_Images)
    End Sub
    Private Sub LoadGfx()
        m_Background.Load(m_ThemePath & "\background.png", g_WPerc, g_HPerc, Me)
        m_LowFrame.Load(AppPath() & "gfx\teddysort\" & m_ThemeName & "\lowframe.png", g_WPerc, g_HPerc, Me)
        LoadMascotAnim("boyspeecha")
    End Sub

    Private Sub LoadSfx()
        m_PickupSnd.OpenMedia(AppPath() & "sfx\teddysort\pick.wav")
    End Sub


    Private Sub TeddySort_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_Grabbed = Nothing
        m_Background.CleanUp()
        m_LowFrame.CleanUp()
        CleanUpSpriteList(m_Boxes)
        CleanUpSpriteList(m_Images)
        m_PickupSnd.CloseMedia()
    End Sub


    Private Sub SetupForm()
        SetupCommonInterface(Me)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID()) <> 0, g_Profile.m_Mascot(GetMixID()) <> 0)
        ' Pins the low frame to the bottom edge; SetupImages uses its top edge to place the item
        ' row.
        m_LowFrame.SetPos(0, Me.ClientRectangle.Height - m_LowFrame.m_Rect.Height)
    End Sub

    Public Sub SetupTheme()

        m_Background.SetRect(Me.ClientRectangle)

        'setup boxes
        Dim width As Integer = 0
        ' Each box is scaled to 20% of the client height and takes 1.5 widths of space, and the
        ' trailing half-width gap is then removed. For example, three boxes 100 wide give 450 - 50
        ' = 400, which is centred horizontally.
        For Each Box As SpriteClass In m_Boxes
            Box.SetHeight(Me.ClientRectangle.Height * 0.2, True)
            width += Box.m_Rect.Width * 1.5
        Next
        width -= m_Boxes(0).m_Rect.Width * 0.5

        Dim NewX As Integer = (Me.ClientRectangle.Width - width) * 0.5
        Dim Ypos As Integer = Me.ClientRectangle.Height * 0.53

        For Each Box As SpriteClass In m_Boxes
            Box.SetPos(NewX, Ypos)
            NewX += Box.m_Rect.Width * 1.5
        Next

        ' Two kitchen boxes show frames 0 and 2; three boxes show frames 0, 1 and 2.
        If m_ThemeName = "kitchen" Then
            If m_NumBoxes = 2 Then
                m_Boxes(0).SetFrame(0, True)
                m_Boxes(1).SetFrame(2, True)
            Else
                m_Boxes(0).SetFrame(0, True)
                m_Boxes(1).SetFrame(1, True)
                m_Boxes(2).SetFrame(2, True)
            End If
        End If


        SetupImages()
    End Sub
    Private Sub SetupImages()

        'setup images at bottom of screen
        Dim width As Integer = Me.ClientRectangle.Width * 0.9
        Dim totalwidth As Integer = 0
        Dim NewX As Integer = 0
        ' The row's centre line sits halfway between the low frame's top and the line one
        ' main-frame data height above the bottom.
        Dim NewY As Integer = Me.ClientRectangle.Height - m_MainFrame.m_DataRect.Height
        NewY -= (NewY - m_LowFrame.m_Rect.Y) * 0.5
        For Each Image As SpriteClass In m_Images
            Image.SetHeight(Me.ClientRectangle.Height * 0.12, True)
            ' Visible items are placed left to right while they fit within 90% of the width.
            ' Hidden or overflowing items are parked just outside the client area, so they cannot
            ' be clicked.
            If NewX + Image.m_Rect.Width < width And Image.m_bVisible Then
                Image.SetPos(NewX, NewY - Image.m_Rect.Height * 0.5)
                NewX += Image.m_Rect.Width * 1.25
                totalwidth += Image.m_Rect.Width * 1.25
            Else
                Image.SetPos(Me.ClientRectangle.Width + 10, Me.ClientRectangle.Height + 10)
            End If
        Next

        'center
        NewX = (Me.ClientRectangle.Width - totalwidth) * 0.5
        For Each Image As SpriteClass In m_Images
            ' totalwidth includes each item's 0.25 trailing gap, and the centring offset is added
            ' to every item, parked ones included.
            Image.m_Rect.X += NewX
        Next
    End Sub

    Public Overrides Sub NewGame()
        ' The grab is cleared because LoadThemeGfx disposes and replaces every item sprite.
        m_Grabbed = Nothing
        LoadThemeGfx()
        SetupTheme()

        Me.Refresh()
    End Sub

    Private Sub TeddySort_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        For Each Image As SpriteClass In m_Images

            If Image.IsUnder(e.X, e.Y) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        If m_Grabbed IsNot Nothing Then
            ' Centres the carried item on the pointer while it moves.
            m_Grabbed.SetPos(e.X - m_Grabbed.m_Rect.Width * 0.5, e.Y - m_Grabbed.m_Rect.Height * 0.5)
            m_Grabbed.Invalidate()
        End If
    End Sub

    Private Sub TeddySort_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Pickup and drop each take a separate click, not a press-and-drag.
        If m_Grabbed Is Nothing Then

            For Each Image As SpriteClass In m_Images

                If Image.IsUnder(e.X, e.Y) Then

                    m_PickupSnd.PlayMedia(False, False)
                    m_Grabbed = Image
                    ' The whole rectangle is copied so DropGrabbed can restore the item's
                    ' position.
                    m_OldPos = m_Grabbed.m_Rect
                    Exit For
                End If
            Next
        Else
            DropGrabbed(e.X, e.Y)

            ' Only a drop can hide an item, so the end of the round is checked only after a drop.
            CheckIfGameOver()
        End If
    End Sub

    Private Sub DropGrabbed(ByVal aX As Single, ByVal aY As Single)

        Dim bFound As Boolean = False
        ' The first box under the drop point decides the result, whether it is right or wrong.
        For Each Box As SpriteClass In m_Boxes
            If Box.IsUnder(aX, aY) Then
                If Box.m_Text = m_Grabbed.m_Text Then
                    m_CorrectSnd.PlayMedia(False, False)
                    m_Grabbed.m_bVisible = False
                    bFound = True
                    ' Re-laying out the row closes the gap left by the item that was just hidden.
                    SetupImages()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If

                Exit For
            End If
        Next

        ' A drop on the wrong box or on no box sends the item back to where it was picked up.
        If bFound = False Then
            'return to old position
            m_Grabbed.SetPos(m_OldPos.X, m_OldPos.Y)
        End If

        m_Grabbed = Nothing
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The round ends only when every item is hidden; the timer then starts the next round.
    ''' </summary>
    Private Sub CheckIfGameOver()

        Dim bGameOver As Boolean = True
        For Each Image As SpriteClass In m_Images
            If Image.m_bVisible = True Then
                bGameOver = False
                Exit For
            End If
        Next

        If bGameOver = True Then
            NewGameTimer.Start()
        End If
    End Sub


    Private Sub TeddySort_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics)
        m_LowFrame.Draw(e.Graphics)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        ' Items are drawn after the boxes so a carried item appears on top of them.
        For Each Box As SpriteClass In m_Boxes
            Box.Draw(e.Graphics)
        Next

        For Each Image As SpriteClass In m_Images
            Image.Draw(e.Graphics)
        Next


    End Sub
End Class
