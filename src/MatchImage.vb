' Runs a picture-matching round: four pictures from one folder sit at the screen corners, and
' their partners from a second folder are asked one at a time in a centre circle. The player
' clicks the corner button that belongs with the centre picture. Load runs LoadGfx, SetupForm and
' NewGame in that order, since SetupForm lays out sprites that LoadGfx has loaded. NewGame fills
' m_AImages and m_BImages in step, giving each pair and its corner button the same m_ID, and
' m_ImgIndex tracks the picture being asked. Clicks compare IDs, move a matched picture beside its
' corner partner, and advance with NextImage until all four are matched.
Imports System
Imports System.IO
Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing

Public Class MatchImage : Inherits GameBaseForm
    ''' <summary>
    ''' Centre pictures from the first folder, shuffled after creation, so their list order is the
    ''' order they are asked in, not the corner order.
    ''' </summary>
    Dim m_AImages As New List(Of SpriteClass)
    ''' <summary>
    ''' Corner pictures from the second folder, kept in corner order: index k sits at corner k and
    ''' pairs with m_Buttons(k).
    ''' </summary>
    Dim m_BImages As New List(Of SpriteClass)
    Dim m_ImgCircle As New SpriteClass
    Dim m_Panda As New SpriteClass
    Dim m_Buttons As New List(Of SpriteClass)
    Dim m_DrawPen As New Pen(Color.Black, 3)
    ''' <summary>
    ''' Full paths sorted by name; an entry in this list pairs with the entry at the same position
    ''' in m_FileListB.
    ''' </summary>
    Dim m_FileListA As New List(Of String)
    Dim m_FileListB As New List(Of String)
    ''' <summary>
    ''' Position in m_AImages of the picture being asked; -1 until NextImage first runs.
    ''' </summary>
    Dim m_ImgIndex As Integer = -1
    '*************************************************************************************************************
    Public Sub New()
        m_GameBaseName = "puzzle"
        m_GameName = "matchimage"
    End Sub
    '*************************************************************************************************************
    Private Sub MatchImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadGfx()
        SetupForm()
        NewGame()
    End Sub
    '*************************************************************************************************************
    Private Function LoadThemeFiles() As Boolean
        Dim DirInfo1 As DirectoryInfo
        Dim DirInfo2 As DirectoryInfo
        Dim FileList1() As FileInfo
        Dim FileList2() As FileInfo

        Dim lev As String = "a"
        Dim g As String() = {"a", "b", "c"}

        ' Profile levels 0, 1 and 2 pick folder sets a, b and c; level 3 draws one of the three at
        ' random each time this runs, and any other value keeps a.
        If g_Profile.m_Level(GetMixID) = 0 Then lev = "a"
        If g_Profile.m_Level(GetMixID) = 1 Then lev = "b"
        If g_Profile.m_Level(GetMixID) = 2 Then lev = "c"
        If g_Profile.m_Level(GetMixID) = 3 Then lev = g(m_Rnd.Next(0, 3))

        ' Pairs come from two sibling folders, so level 1 reads b1 and b2 under the theme path.
        DirInfo1 = New DirectoryInfo(m_ThemePath + "\" + lev + "1\")
        DirInfo2 = New DirectoryInfo(m_ThemePath + "\" + lev + "2\")

        FileList1 = DirInfo1.GetFiles("item*.png")
        FileList2 = DirInfo2.GetFiles("item*.png")
        ' The listing order differs between systems, so both lists are sorted by name.
        Array.Sort(FileList1, Function(x, y) StringComparer.OrdinalIgnoreCase.Compare(x.Name, y.Name))
        Array.Sort(FileList2, Function(x, y) StringComparer.OrdinalIgnoreCase.Compare(x.Name, y.Name))

        ' UBound is the count minus one, so this checks that both folders hold the same number of
        ' files; on a mismatch the lists keep their old contents.
        If UBound(FileList1) <> UBound(FileList2) Then
            MsgBox("The number of matching images does not match.", MsgBoxStyle.Critical, g_Title)
            Return False
        End If

        m_FileListA.Clear()
        m_FileListB.Clear()

        'Fill up filename lists
        For Each fi As FileInfo In FileList1
            m_FileListA.Add(fi.FullName)
        Next
        For Each fi As FileInfo In FileList2
            m_FileListB.Add(fi.FullName)
        Next

        Return True
    End Function
    '*************************************************************************************************************
    'Load and setup all the graphics
    '*************************************************************************************************************
    Private Sub LoadGfx()
        Dim i As Integer
        Dim Button As SpriteClass
        ' Each button gets two images, its normal look and then its highlighted look, which
        ' MouseMove selects as frames 0 and 1.
        For i = 1 To 4
            Button = New SpriteClass
            Button.Load(AppPath() + "gfx\matchimage\button" + i.ToString + "a.png", g_WPerc, g_HPerc, Me)
            Button.Load(AppPath() + "gfx\matchimage\button" + i.ToString + "b.png", g_WPerc, g_HPerc, Me)
            m_Buttons.Add(Button)
        Next

        m_ImgCircle.Load(AppPath() + "gfx\matchimage\circle.png", g_WPerc, g_HPerc, Me)

        ' The four panda images all go into one sprite for the end-of-round animation.
        For i = 0 To 3
            m_Panda.Load(AppPath() + "gfx\matchimage\panda" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
        Next
    End Sub
    '*************************************************************************************************************
    'Setup interface objects
    '*************************************************************************************************************
    Private Sub SetupForm()
        Dim w As Integer
        Dim h As Integer
        Dim sw As Integer
        Dim sh As Integer
        Dim border_h As Integer
        Dim col_w As Integer

        SetupCommonInterface(Me, True)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0, g_Profile.m_NextBtn(GetMixID) <> 0, False, False)
        ToogleCommonExtras(False, False)

        m_Background.SetRect(ClientRectangle)

        sw = ClientRectangle.Width
        sh = ClientRectangle.Height
        ' The circle and pictures are sized from a quarter of the client height; assigning to
        ' Integer rounds, so 600 px gives 150 and a circle height of 165.
        border_h = ClientRectangle.Height * 0.25

        m_ImgCircle.SetHeight(border_h * 1.1, True)
        m_ImgCircle.SetPos((sw * 0.5) - (m_ImgCircle.m_Rect.Width * 0.5), (sh * 0.5) - (m_ImgCircle.m_Rect.Height * 0.5))

        ' The panda shares the circle's rectangle and is drawn last in Paint, so when shown it
        ' covers the centre.
        m_Panda.SetRect(m_ImgCircle.m_Rect)

        w = m_Buttons(0).m_Rect.Width
        h = m_Buttons(0).m_Rect.Height
        ' Buttons overhang the circle's corners by 40% of a button's width, on both axes: with 100
        ' px wide buttons each one sticks out 40 px sideways and 40 px above or below the circle.
        col_w = m_Buttons(0).m_Rect.Width * 0.4

        m_Buttons(0).SetPos(m_ImgCircle.m_Rect.Left - col_w, m_ImgCircle.m_Rect.Top - col_w)
        m_Buttons(1).SetPos(m_ImgCircle.m_Rect.Right - w + col_w, m_ImgCircle.m_Rect.Top - col_w)
        m_Buttons(2).SetPos(m_ImgCircle.m_Rect.Left - col_w, m_ImgCircle.m_Rect.Bottom - h + col_w)
        m_Buttons(3).SetPos(m_ImgCircle.m_Rect.Right - w + col_w, m_ImgCircle.m_Rect.Bottom - h + col_w)
    End Sub
    '*************************************************************************************************************
    Private Sub MatchImage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        CleanUpSpriteList(m_AImages)
        CleanUpSpriteList(m_BImages)
        CleanUpSpriteList(m_Buttons)
        m_ImgCircle.CleanUp()
        m_Panda.CleanUp()
        m_DrawPen.Dispose()
    End Sub
    '*************************************************************************************************************
    'Setup the game..
    '*************************************************************************************************************
    Public Overrides Sub NewGame()
        Dim ImgA, ImgB As SpriteClass
        Dim Cx, Cy, rx, ry, ri, rlist_i, norm_h As Integer
        Dim rand_list As New List(Of Integer)

        ' The previous round's pictures are released before new ones are loaded.
        CleanUpSpriteList(m_AImages)
        CleanUpSpriteList(m_BImages)

        m_Panda.m_bVisible = False
        m_Panda.SetFrame(0, False)
        ' One of eight reward clips, numbered 0 to 7, is chosen per round.
        m_Panda.LoadSpeech(g_SpeechPath + "mascotspeech\rewardspeech" + m_Rnd.Next(0, 8).ToString + ".wav")

        m_ImgIndex = -1

        ' Without matching folders in the first round there is nothing to play, and the message
        ' box has said why. A later round keeps the files it has.
        If Not LoadThemeFiles() And m_FileListA.Count = 0 Then
            Me.Close()
            Exit Sub
        End If

        norm_h = ClientRectangle.Height * 0.25
        Cx = ClientRectangle.Width
        Cy = ClientRectangle.Height
        rx = 0
        ry = 0

        ' rand_list holds every pair index; drawing and removing from it gives four distinct
        ' pairs, so each folder needs at least four files.
        For i As Integer = 0 To m_FileListA.Count - 1
            rand_list.Add(i)
        Next

        For i As Integer = 1 To 4
            ri = m_Rnd.Next(0, rand_list.Count)
            rlist_i = rand_list.Item(ri)
            rand_list.RemoveAt(ri)

            ImgA = New SpriteClass
            ImgB = New SpriteClass

            ImgA.Load(m_FileListA.Item(rlist_i), g_WPerc, g_HPerc, Me)
            ImgA.SetHeight(norm_h, True)
            ImgA.SetPos((Cx * 0.5) - (ImgA.m_Rect.Width * 0.5), (Cy * 0.5) - (ImgA.m_Rect.Height * 0.5))
            ImgA.m_bVisible = False
            ' The centre picture, its partner's button and the corner position all share ID i,
            ' which is what the click handler compares.
            ImgA.m_ID = i
            m_Buttons(i - 1).m_ID = i

            ImgB.Load(m_FileListB.Item(rlist_i), g_WPerc, g_HPerc, Me)
            ImgB.SetHeight(norm_h, True)

            ' Corners 1 to 4 are top-left, top-right, bottom-left and bottom-right: left pictures
            ' start at 10% of the width, right ones end at 90%, and rows are centred at 25% and
            ' 75% of the height. For 800×600 and a 120×150 picture, corner 2 gives rx 600 and ry
            ' 75.
            Select Case i
                Case 1
                    rx = Cx * 0.1
                    ry = (Cy * 0.25) - (ImgB.m_Rect.Height * 0.5)
                Case 2
                    rx = (Cx * 0.9) - (ImgB.m_Rect.Width)
                    ry = (Cy * 0.25) - (ImgB.m_Rect.Height * 0.5)
                Case 3
                    rx = Cx * 0.1
                    ry = (Cy * 0.75) - (ImgB.m_Rect.Height * 0.5)
                Case 4
                    rx = (Cx * 0.9) - (ImgB.m_Rect.Width)
                    ry = (Cy * 0.75) - (ImgB.m_Rect.Height * 0.5)
            End Select

            ImgB.SetPos(rx, ry)

            m_AImages.Add(ImgA)
            m_BImages.Add(ImgB)
        Next

        ' Shuffling only the centre list changes the order in which pictures are asked; the IDs
        ' still tie each one to its corner.
        ShuffleList(m_AImages)

        For Each s As SpriteClass In m_Buttons
            s.m_bVisible = True
        Next

        Call NextImage()

        Refresh()
    End Sub
    '*************************************************************************************************************
    Private Function NextImage() As Boolean
        ' Past the last picture the index wraps to 0 and False reports the round done; otherwise
        ' the next picture is made visible. Earlier pictures stay visible beside their corners.
        m_ImgIndex += 1

        If m_ImgIndex >= m_AImages.Count Then
            m_ImgIndex = 0
            Return False 'All images have been finished..
        End If

        m_AImages(m_ImgIndex).m_bVisible = True
        Return True
    End Function
    '*************************************************************************************************************
    Private Sub MatchImage_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Buttons are reset to frame 0 until one under the pointer is found; that one is
        ' highlighted and the loop stops.
        For Each s As SpriteClass In m_Buttons
            s.SetFrame(0, True)
            If s.IsUnder(e.X, e.Y, False) Then
                s.SetFrame(1, True)
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next
    End Sub
    '*************************************************************************************************************
    Private Sub MatchImage_MouseClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        For i As Integer = 0 To m_Buttons.Count - 1
            If m_Buttons.Item(i).IsUnder(e.X, e.Y, False) Then
                ' The loop stops at the first button under the pointer, and a hit counts only when
                ' that button's ID equals the current centre picture's ID.
                If m_Buttons.Item(i).m_ID = m_AImages(m_ImgIndex).m_ID Then 'If I get the correct image
                    m_CorrectSnd.PlayMedia(False, False)
                    m_Buttons.Item(i).m_bVisible = False
                    ' Button index i is also the corner index in m_BImages, so the matched picture
                    ' moves next to its partner.
                    PlaceCorrect(i)
                    If NextImage() Then
                        Exit For 'There are more images..
                    Else
                        ' Only the last match reaches here, which starts the panda animation and
                        ' NewGameTimer with interval 1 and Tag 1.
                        m_Panda.StartAnim(300, Me)
                        NewGameTimer.Interval = 1
                        NewGameTimer.Tag = 1
                        NewGameTimer.Start()
                        Exit For 'all images have been matched successfully!
                    End If
                Else
                    m_WrongSnd.PlayMedia(False, False)
                    Exit For 'I pressed the wrong image!
                End If
            End If
        Next
        ' Repaints after every click so hidden buttons and moved pictures show.
        Refresh()
    End Sub
    '*************************************************************************************************************
    Private Sub PlaceCorrect(ByVal aPosIndex As Integer)
        Dim i As Integer
        Dim j As Integer
        i = 0
        j = m_BImages(aPosIndex).m_Rect.Y
        ' With an 800 px width and 120 px pictures, corner 0 ends at x 200, so the picture goes to
        ' 200; corner 1 starts at 600, so it goes to 480.
        If aPosIndex = 0 Or aPosIndex = 2 Then
            i = m_BImages(aPosIndex).m_Rect.Right
        End If
        If aPosIndex = 1 Or aPosIndex = 3 Then
            i = m_BImages(aPosIndex).m_Rect.Left - m_AImages(m_ImgIndex).m_Rect.Width
        End If
        ' The matched centre picture moves beside its corner picture, at the same top. Left
        ' corners sit right of their corner picture, and right corners left of it.
        m_AImages(m_ImgIndex).m_Rect.X = i
        m_AImages(m_ImgIndex).m_Rect.Y = j
    End Sub
    '*************************************************************************************************************
    Private Sub MatchImage_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Drawing order sets the layering: buttons, then the circle, then centre and corner
        ' pictures, then the panda on top.
        e.Graphics.Clear(Color.White)
        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)

        For Each s As SpriteClass In m_Buttons
            s.Draw(e.Graphics, False)
        Next

        m_ImgCircle.Draw(e.Graphics, False)

        For Each s As SpriteClass In m_AImages
            s.Draw(e.Graphics, False)
        Next

        For Each s As SpriteClass In m_BImages
            s.Draw(e.Graphics, False)
        Next

        m_Panda.Draw(e.Graphics, False)
    End Sub
End Class
