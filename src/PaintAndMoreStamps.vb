' Shows a picker for one kind of stamp (backgrounds, image stamps or animations), which the caller
' chooses through m_StampType before the window loads. Load builds the sprite list for that kind
' once, from files under the application path, and SetupSelection lays the list out as a grid.
' Image mode adds a row of six category icons above the grid: the first five switch between
' word-list categories and the last opens a file dialog. A click stores the chosen sprite in
' m_Selected and hides the window so the caller can read it; Escape hides it with m_Selected
' cleared, and disposal releases the three sprite lists. Paint and the mouse handlers all walk the
' same lists, so their positions come only from the last SetupSelection.
Imports System.IO

Public Class PaintAndMoreStamps

    ''' <summary>
    ''' The kind of sprite offered; it decides which list Load builds, Paint draws and clicks
    ''' search.
    ''' </summary>
    Public Enum StampType
        BACKGROUND
        IMAGES
        ANIMATIONS
    End Enum

    Private m_WordList As New WordList

    Private m_Images As New List(Of SpriteClass)
    Private m_Backgrounds As New List(Of SpriteClass)
    Private m_Anims As New List(Of SpriteClass)
    Private m_CatMenu As New List(Of SpriteClass)
    Private m_CatList As New List(Of String)
    Private m_CatIndex As Integer = 0
    Private m_CatMenuY As Integer = 0
    Private m_PinkDarkColor As Color = Color.FromArgb(125, 85, 130)
    Private m_PinkLightColor As Color = Color.FromArgb(230, 220, 230)

    ''' <summary>
    ''' Starts at -1, which matches no StampType, so the first Load always lays out the grid.
    ''' </summary>
    Private m_LastType As Integer = -1
    ''' <summary>
    ''' The pick the caller reads after the window hides; Nothing means no choice was made.
    ''' </summary>
    Public m_Selected As SpriteClass = Nothing
    Public m_StampType As StampType = StampType.IMAGES


    Private Sub PaintAndMoreStamps_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Cursor = Cursors.WaitCursor

        ' Lists are loaded only while empty, and the layout is skipped when the kind is the same
        ' as at the last load.
        If m_LastType <> m_StampType Then
            Select Case m_StampType

                Case StampType.BACKGROUND
                    If m_Backgrounds.Count = 0 Then
                        LoadBackgrounds()
                    End If
                    SetupSelection(m_Backgrounds, 4)

                Case StampType.IMAGES
                    If m_Images.Count = 0 Then
                        ' LoadCatStamps must run before LoadImages, because LoadImages reads the
                        ' category name at m_CatIndex to find its word list file.
                        LoadCatMenu()
                        LoadCatStamps()
                        LoadImages()
                    End If
                    SetupSelection(m_Images, 5)

                Case StampType.ANIMATIONS
                    If m_Anims.Count = 0 Then
                        LoadAnims()
                    End If
                    SetupSelection(m_Anims, 5)
            End Select
        End If

        m_LastType = m_StampType
        Me.Cursor = Cursors.Default


    End Sub

    Private Sub PaintAndMoreStamps_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Clears any pick left from an earlier showing, so the caller sees Nothing unless this
        ' showing ends in a click.
        m_Selected = Nothing
    End Sub

    Private Sub PaintAndMoreStamps_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        CleanUpSpriteList(m_Backgrounds)
        CleanUpSpriteList(m_Images)
        CleanUpSpriteList(m_Anims)
    End Sub

    Private Sub LoadBackgrounds()

        If m_Backgrounds.Count() = 0 Then
            ' Only the small preview files are listed; the click handler later turns a chosen
            ' preview's path into the matching bg file name.
            Dim lFiles() As String = Directory.GetFiles(AppPath() + "gfx\paintandmore\backgrounds\", "small*.png")
            For Each lFile In lFiles
                Dim lNewSprite As New SpriteClass
                lNewSprite.Load(lFile, g_WPerc, g_HPerc, Me)
                lNewSprite.SetBorder(m_PinkDarkColor, 3)
                m_Backgrounds.Add(lNewSprite)
            Next
        End If

    End Sub

    Private Sub LoadCatStamps()
        m_CatList.Add("paintanimals")
        m_CatList.Add("paintfood")
        m_CatList.Add("painthome")
        m_CatList.Add("paintnature")
        m_CatList.Add("paintvehicles")
        m_CatIndex = 0
    End Sub

    Private Sub LoadCatMenu()
        LoadCatMenuItem("fox")
        LoadCatMenuItem("cake")
        LoadCatMenuItem("chair")
        LoadCatMenuItem("forest")
        LoadCatMenuItem("car")
        LoadCatMenuItem("computer")
    End Sub

    Private Sub LoadCatMenuItem(ByVal aGfxFile As String)

        Dim lNewSprite As New SpriteClass
        lNewSprite.Load(AppPath() + "gfx\images\" + aGfxFile + ".png", g_WPerc, g_HPerc, Me)
        ' The ID is the icon's index in m_CatMenu, which Paint compares with m_CatIndex to circle
        ' the current category.
        lNewSprite.m_ID = m_CatMenu.Count
        m_CatMenu.Add(lNewSprite)

    End Sub

    Private Sub LoadImages()

        ' If the word list fails to load, the window closes and m_Images keeps its previous
        ' sprites.
        If m_WordList.LoadWordList(g_WordListPath + m_CatList(m_CatIndex) + ".dat", False) = False Then
            Me.Close()
            Return
        End If

        Me.Cursor = Cursors.WaitCursor

        ' Old sprites are released first, so switching categories replaces the grid instead of
        ' adding to it.
        CleanUpSpriteList(m_Images)

        For Each lWord In m_WordList.GetList()

            Dim lNewSprite As New SpriteClass
            LoadWordImage(lWord, Me, lNewSprite)
            m_Images.Add(lNewSprite)

        Next

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub LoadAnims()

        If m_Anims.Count() = 0 Then
            ' Each animation is found by its first frame, a file ending in 0.png. A file ending in
            ' 10.png beside its animation's 0.png is that animation's eleventh frame, so it is skipped.
            Dim lFiles() As String = Directory.GetFiles(AppPath() + "gfx\paintandmore\anim\", "*0.png")

            For Each lFile In lFiles
                If lFile.EndsWith("10.png") AndAlso File.Exists(lFile.Substring(0, lFile.Length - 6) + "0.png") Then Continue For
                Dim lNewSprite As New SpriteClass
                ' Strips the trailing 0.png to get the frame prefix, e.g. anim\dog0.png gives
                ' anim\dog. Frames dog0.png to dog10.png are then loaded in order, and any number
                ' with no file is skipped.
                Dim lFrameString As String = lFile.Substring(0, lFile.Length - 5)
                For i As Integer = 0 To 10
                    Dim lTmp As String = lFrameString + i.ToString + ".png"
                    If File.Exists(lTmp) Then
                        lNewSprite.Load(lTmp, g_WPerc, g_HPerc, Me)
                    End If
                Next

                lNewSprite.m_TextData = lFrameString
                ' The sound sits at the same relative path under sfx instead of gfx, so the prefix
                ' above gives sfx\paintandmore\anim\dog.wav.
                Dim lsoundstring As String = lFrameString.Replace("gfx\paintandmore", "sfx\paintandmore")
                lsoundstring += ".wav"
                lNewSprite.LoadSound(lsoundstring)

                lNewSprite.m_RestartAnim = True
                m_Anims.Add(lNewSprite)

            Next
        End If


    End Sub

    Private Sub SetupSelection(ByRef aList As List(Of SpriteClass), aColNum As Integer)

        ' Reset so that backgrounds and animations, which have no category row, start their grid
        ' at the top.
        m_CatMenuY = 0

        Dim w As Integer
        Dim h As Integer
        Dim l As Integer = 0
        Dim r As Integer
        Dim b As Integer
        Dim col As Integer = 0
        Dim rowNum As Integer
        Dim offset As Integer = 5 * g_HPerc


        If m_StampType = StampType.IMAGES Then
            ' The category row splits the width evenly, e.g. 800 pixels over six icons gives 133
            ' each, and takes a fifth of the height.
            w = Me.ClientRectangle.Width / m_CatMenu.Count
            h = Me.ClientRectangle.Height * 0.2

            For Each lMenuItem In m_CatMenu
                Dim rect As New Rectangle(l, offset, w, h)
                lMenuItem.PlaceInRect(rect, 0, True)
                l += w
            Next
            ' The grid starts below the first icon's placed height plus a margin; Paint also uses
            ' this value for the band behind the row.
            m_CatMenuY = m_CatMenu(0).m_Rect.Height + 10 * g_HPerc
        End If

        rowNum = 1

        ' Count / aColNum is rounded up, so 12 / 5 = 2.4 gives 3 rows and 2 / 5 gives 1.
        If m_StampType = StampType.BACKGROUND Then
            rowNum = Math.Ceiling(m_Backgrounds.Count / aColNum)
        End If

        If m_StampType = StampType.IMAGES Then
            rowNum = Math.Ceiling(m_Images.Count / aColNum)
        End If

        If m_StampType = StampType.ANIMATIONS Then
            rowNum = Math.Ceiling(m_Anims.Count / aColNum)
        End If

        r = 5 * g_HPerc
        ' Leaves aColNum + 1 gaps of r, one before each column and one after the last. With width
        ' 800, g_HPerc 1 and five columns, w = (800 - 30) / 5 = 154, giving lefts of 5, 164, 323,
        ' 482 and 641.
        w = (Me.ClientRectangle.Width - (aColNum + 1) * r) / aColNum
        ' Rows share the height left below the category row, minus a bottom margin of 5 * g_HPerc.
        h = (Me.ClientRectangle.Height - m_CatMenuY - (5 * g_HPerc)) / rowNum
        l = r
        offset = m_CatMenuY + 5 * g_HPerc

        For Each lSprite In aList

            Dim rect As New Rectangle(l, offset, w, h)
            lSprite.PlaceInRect(rect, 0, True)

            l += (w + r)
            col += 1
            ' After the last column, the next sprite wraps to the left edge one row lower.
            If col = aColNum Then
                col = 0
                offset += h
                l = r
            End If
        Next

    End Sub

    Public Function LoadUserImage() As Boolean

        Dim openFileDialog1 As New OpenFileDialog()
        openFileDialog1.Title = g_Title
        openFileDialog1.InitialDirectory = AppPath() + "gfx\paintimages\"
        openFileDialog1.RestoreDirectory = True
        openFileDialog1.ReadOnlyChecked = True
        openFileDialog1.FileName = ""
        openFileDialog1.Filter = "Image Files(*.BMP;*.JPG;*.PNG)|*.BMP;*.JPG;*.PNG"

        ' Returns True only when a file was chosen and loaded into m_Selected; a cancelled dialog
        ' returns False and leaves m_Selected as it was.
        If openFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Try
                m_Selected = New SpriteClass
                m_Selected.Load(openFileDialog1.FileName, g_WPerc, g_HPerc, Me)
                Return True

            Catch ex As Exception
                ' A load failure shows the full exception text and falls through to return False.
                MsgBox(ex.ToString(), MsgBoxStyle.Exclamation, g_Title)
            End Try
        End If

        Return False

    End Function

    Private Sub PaintAndMoreStamps_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then
            m_Selected = Nothing
            Me.Hide()
        End If

    End Sub

    Private Sub PaintAndMoreStamps_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick

        Select Case m_StampType

            Case StampType.BACKGROUND

                For i As Integer = 0 To m_Backgrounds.Count - 1
                    Dim lSprite As SpriteClass = m_Backgrounds(i)
                    If lSprite.IsUnder(e.X, e.Y, False) Then
                        ' For a name such as small01.png, the last 11 characters are the whole
                        ' file name, and replacing small with bg points the sprite at bg01.png
                        ' before it is handed back. The new path stays on the sprite in
                        ' m_Backgrounds.
                        Dim lstring As String = lSprite.m_Path.Substring(lSprite.m_Path.Length - 11)
                        Dim lstring2 As String = lstring.Replace("small", "bg")
                        lSprite.m_Path = lSprite.m_Path.Replace(lstring, lstring2)
                        m_Selected = lSprite
                        Me.Hide()
                        Return
                    End If
                Next
                Return

            Case StampType.IMAGES

                For i As Integer = 0 To m_CatMenu.Count - 1
                    Dim lSprite As SpriteClass = m_CatMenu(i)
                    If lSprite.IsUnder(e.X, e.Y, False) Then
                        ' The last icon is not one of the five categories in m_CatList: it opens a
                        ' file dialog, and the window hides only if a file was loaded.
                        If i = m_CatMenu.Count - 1 Then
                            If LoadUserImage() = False Then
                                Return
                            End If
                            Me.Hide()
                            Return
                        End If
                        ' Clicking the current category does nothing; any other category reloads
                        ' its words, lays out the grid again and repaints.
                        If i = m_CatIndex Then
                            Return
                        End If
                        m_CatIndex = i
                        LoadImages()
                        SetupSelection(m_Images, 5)
                        Me.Refresh()
                        Return
                    End If
                Next

                ' Image stamps are checked only when the click missed every category icon.
                For Each lSprite In m_Images
                    If lSprite.IsUnder(e.X, e.Y, False) Then
                        m_Selected = lSprite
                        Me.Hide()
                    End If
                Next

            Case StampType.ANIMATIONS

                For Each lSprite In m_Anims
                    If lSprite.IsUnder(e.X, e.Y, False) Then

                        m_Selected = lSprite
                        Me.Hide()
                    End If
                Next

        End Select

    End Sub


    Private Sub PaintAndMoreStamps_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        ' The cursor is reset first and becomes a hand only over a sprite that reacts to clicks.
        Me.Cursor = Cursors.Default

        For Each lSprite In m_CatMenu
            If lSprite.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next

        For Each lSprite In m_Images
            If lSprite.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next

        If m_StampType = StampType.ANIMATIONS Then
            For Each lSprite In m_Anims
                If lSprite.IsUnder(e.X, e.Y, False) Then
                    ' An animation starts, with its sound, only when hovered while resting on
                    ' frame 0, so moving within a running one doesn't restart it. Every animation
                    ' not under the pointer is stopped.
                    If lSprite.GetFrame() = 0 Then
                        lSprite.StartAnim(250, Me)
                        lSprite.PlaySound()
                        Me.Cursor = Cursors.Hand
                        Return
                    End If
                Else
                    lSprite.StopAnim(True)
                End If
            Next
        End If

    End Sub

    Private Sub PaintAndMoreStamps_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        Select Case m_StampType

            Case StampType.BACKGROUND
                For Each lSprite In m_Backgrounds
                    lSprite.Draw(e.Graphics, False)
                Next

            Case StampType.IMAGES
                ' The light band and the dark line end at m_CatMenuY + 5, close to where
                ' SetupSelection begins the grid.
                e.Graphics.FillRectangle(New SolidBrush(m_PinkLightColor), 0, 0, Me.ClientRectangle.Width, m_CatMenuY + 5)
                e.Graphics.DrawLine(New Pen(m_PinkDarkColor, 4), 0, m_CatMenuY + 5, Me.ClientRectangle.Width, m_CatMenuY + 5)
                For Each lSprite In m_CatMenu
                    ' The current category's icon gets a white disc with a dark outline drawn
                    ' behind it, matched through m_ID.
                    If lSprite.m_ID = m_CatIndex Then
                        e.Graphics.FillEllipse(New SolidBrush(Color.White), lSprite.m_Rect)
                        e.Graphics.DrawEllipse(New Pen(m_PinkDarkColor, 3), lSprite.m_Rect)
                    End If
                    lSprite.Draw(e.Graphics, False)
                Next

                For Each lSprite In m_Images
                    lSprite.Draw(e.Graphics, False)
                Next

            Case StampType.ANIMATIONS
                For Each lSprite In m_Anims
                    lSprite.Draw(e.Graphics, False)
                Next

        End Select

    End Sub

End Class
