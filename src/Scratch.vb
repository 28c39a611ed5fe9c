' Runs a scratch-off picture round. An animated picture sits under a cover bitmap cut into square
' cells, and pressing or dragging with the left button uncovers the cell under the pointer. Load
' calls LoadGfx, LoadFiles, SetupForm and NewGame in that order. NewGame must load the picture
' before SetupScratchAreas, because the cells are laid over m_Image.m_Rect. When more than
' m_PercToScratch percent of the cells are uncovered, the rest are cleared, the cursor hides, and
' AnimTimer plays the animation twice with its sound before starting NewGameTimer.
Imports System.IO

Partial Public Class Scratch
    Inherits GameBaseForm

    ''' <summary>
    ''' The cover is sized 800 by 600 scaled by g_HPerc, and Paint reads it at offsets relative to
    ''' the picture's top-left corner.
    ''' </summary>
    Dim m_ScratchBitmap As Bitmap 'scribble on this..
    Dim m_Image As New SpriteClass
    Dim m_SmallFrame As New SpriteClass 'small frame to display image in
    Dim m_FileNames As New List(Of String)
    ''' <summary>
    ''' LoadAnimImages advances this before using it, so with several names the first round shows
    ''' the second shuffled name.
    ''' </summary>
    Dim m_FileIndex As Integer = 0
    ''' <summary>
    ''' One square of the cover in screen coordinates; m_Done means it has been scratched away and
    ''' is no longer drawn.
    ''' </summary>
    Private Class ScratchArea
        Public m_Rect As Rectangle
        Public m_Done As Boolean = False
    End Class
    Dim m_AreasList As New List(Of ScratchArea)
    ''' <summary>
    ''' The test is strictly greater than: with 192 cells, 144 done gives exactly 75, so the 145th
    ''' cell ends the round.
    ''' </summary>
    Dim m_PercToScratch As Long = 75 'percent that needs to be scratched to complete..
    Dim m_DoneAreas As Long = 0
    Dim m_AnimSnd As New MMedia
    Dim m_ScratchSnd As New MMedia

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "puzzle"
        m_GameName = "scratch"
    End Sub

    Private Sub Scratch_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadGfx()
        LoadFiles()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()

        'load small frame
        m_SmallFrame.Load(AppPath() & "gfx\scratch\smallframe.png", g_WPerc, g_HPerc, Me)

        'set up background image from file.  
        m_ScratchBitmap = New Bitmap(CInt(800 * g_HPerc), CInt(600 * g_HPerc))
        ' The surface picture is stretched over the whole cover bitmap, whatever its own size.
        Dim aSurface As New Bitmap(FilePath(AppPath() & "gfx\scratch\surface.png"))
        Dim g As Graphics = Graphics.FromImage(m_ScratchBitmap)
        g.DrawImage(aSurface, 0, 0, m_ScratchBitmap.Width, m_ScratchBitmap.Height)

        'CleanUp
        aSurface.Dispose()
        g.Dispose()

        LoadMascotAnim("speecha")
    End Sub

    Private Sub LoadFiles()
        Dim aDirInfo As New IO.DirectoryInfo(AppPath() & "gfx\scratch\images\")
        Dim aFiles() As FileInfo = aDirInfo.GetFiles("*0.gif")

        For Each aFile In aFiles
            ' Only frame-zero files are listed; cutting the last five characters ("0.gif") leaves
            ' the base name, e.g. ab0.gif gives ab.
            Dim aName As String = aFile.Name.Substring(0, aFile.Name.Length - 5)
            m_FileNames.Add(aName)
        Next
        ShuffleList(Of String)(m_FileNames)
    End Sub

    Private Sub Scratch_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Restores the cursor, since StartAnim hides it and the form may close while it is hidden.
        AnimTimer.Stop()
        m_ScratchBitmap.Dispose()
        m_Image.CleanUp()
        m_SmallFrame.CleanUp()
        m_AnimSnd.CloseMedia()
        m_ScratchSnd.CloseMedia()
        Me.Cursor = Cursors.Default
        Cursor.Show()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(Me.GetMixID()), g_Profile.m_NextBtn(Me.GetMixID()), False, False)
        ToogleCommonExtras(False, g_Profile.m_Mascot(Me.GetMixID()))
        ' The small frame is loaded in LoadGfx, so LoadGfx must run before this centring.
        m_SmallFrame.CenterRect(Me.ClientRectangle)
    End Sub

    Public Overrides Sub NewGame()
        AnimTimer.Stop()
        m_DoneAreas = 0
        LoadAnimImages()
        SetupScratchAreas()
        ' One of scratch0 to scratch2 is picked each round.
        m_ScratchSnd.OpenMedia(AppPath() & "sfx\scratch\scratch" & m_Rnd.Next(0, 3) & ".wav")
        Me.Cursor = Cursors.Hand
        ' Shows the cursor again after StartAnim hid it in the previous round.
        Cursor.Show()
        Me.Refresh()
    End Sub

    Private Sub LoadAnimImages()
        m_Image.CleanUp()
        ' With a single name, the index wraps straight back to 0.
        m_FileIndex += 1
        If m_FileIndex >= m_FileNames.Count Then
            m_FileIndex = 0
        End If

        Dim aBasisName As String = m_FileNames(m_FileIndex)

        'Load all images for the current animation basis name.. (01.gif, 02.gif etc)
        For n = 0 To 10
            Dim aImgName As String = AppPath() & "gfx\scratch\images\" & aBasisName & n & ".gif"
            ' Numbers in 0 to 10 with no file are skipped, so a picture may have any subset of
            ' those frames.
            If File.Exists(aImgName) = True Then
                m_Image.Load(aImgName, g_WPerc, g_HPerc, Me)
            End If
        Next
        m_Image.CenterRect(Me.ClientRectangle)
        m_Image.m_LoopAnim = True
        ' m_ID is reused here as the count of finished animation passes in AnimTimer_Tick.
        m_Image.m_ID = 0
        m_AnimSnd.CloseMedia()
        ' The sound file shares the picture's base name.
        m_AnimSnd.OpenMedia(AppPath() & "sfx\scratch\" & aBasisName & ".wav")
    End Sub

    Private Sub ScratchUnder(ByVal aX, ByVal aY)
        ' Once the finishing animation is running, scratching does nothing.
        If AnimTimer.Enabled = True Then Return

        'remove area from bitmap (if scratched)
        'check if it's clicked	
        For Each aArea In m_AreasList
            ' At most one cell is uncovered per mouse event, because the loop returns after the
            ' first match.
            If aArea.m_Done = False AndAlso aArea.m_Rect.Contains(aX, aY) = True Then
                aArea.m_Done = True
                m_DoneAreas += 1
                ' Only the uncovered cell is repainted.
                Me.Invalidate(aArea.m_Rect)
                'check perc if completed
                If (m_DoneAreas / m_AreasList.Count * 100) > m_PercToScratch Then
                    StartAnim()
                End If

                'play a sound
                If m_ScratchSnd.IsPlaying() = False Then m_ScratchSnd.PlayMedia(False, False)

                Return
            End If
        Next
    End Sub

    Private Sub StartAnim()
        ' Marking every cell done means the next paint draws none of the cover.
        For Each aArea In m_AreasList
            aArea.m_Done = True
        Next 'mark all left as done
        ' Frames advance every 400 ms.
        AnimTimer.Interval = 400
        AnimTimer.Start()
        Cursor.Hide()
    End Sub

    Private Sub Scratch_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ScratchUnder(e.X, e.Y)
    End Sub

    Private Sub Scratch_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' Only movement with the left button held scratches; moving without it does nothing.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ScratchUnder(e.X, e.Y)
        End If
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' The sound restarts each time frame 1 comes round, once per pass.
        If m_Image.GetFrame() = 1 Then m_AnimSnd.PlayMedia(False, False)

        If m_Image.IsLastFrame() = True Then
            m_Image.m_ID += 1
        End If

        ' After the last frame has been reached twice, the timer stops and NewGameTimer starts
        ' with Tag 1.
        If m_Image.m_ID >= 2 Then 'finished anim
            AnimTimer.Stop()
            NewGameTimer.Tag = 1
            NewGameTimer.Start()
        End If

        m_Image.NextFrame(True, True)
    End Sub

    Private Sub Scratch_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Layering: black clear, frame and buttons, the small frame, the picture, then the
        ' remaining cover cells on top.
        e.Graphics.Clear(Color.Black)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        m_SmallFrame.Draw(e.Graphics, False)
        m_Image.Draw(e.Graphics, False)
        For Each aArea In m_AreasList
            Dim aCopySectionRect As Rectangle = aArea.m_Rect
            ' The source rectangle is the cell shifted by the picture's position, so the cover's
            ' top-left matches the picture's; a cell at X 250 over a picture at X 200 copies from
            ' X 50 of the bitmap.
            aCopySectionRect.X = CInt(aCopySectionRect.X - m_Image.m_Rect.X)
            aCopySectionRect.Y = CInt(aCopySectionRect.Y - m_Image.m_Rect.Y)
            ' Scratched cells draw nothing, which leaves the picture visible.
            If aArea.m_Done = False Then e.Graphics.DrawImage(m_ScratchBitmap, aArea.m_Rect, aCopySectionRect, GraphicsUnit.Pixel)
        Next
    End Sub


    Private Sub SetupScratchAreas()
        m_AreasList.Clear()
        ' Square cells of about 50 px on a 900 px high screen cover the picture in screen
        ' coordinates; 800x600 gives 16x12 cells. The last row and column are clipped.
        Dim aSize As Integer = Math.Max(1, CInt(50 * g_HPerc))
        ' The bounds are clamped to the cover bitmap's size, so every source rectangle in Paint
        ' stays inside it.
        Dim aBounds As New Rectangle(CInt(m_Image.m_Rect.X), CInt(m_Image.m_Rect.Y), Math.Min(CInt(m_Image.m_Rect.Width), m_ScratchBitmap.Width), Math.Min(CInt(m_Image.m_Rect.Height), m_ScratchBitmap.Height))
        ' A 420 px wide bound with 50 px cells gives columns starting at offsets 0 to 400, nine in
        ' all, and the last is 20 px wide after Intersect.
        For aY As Integer = aBounds.Top To aBounds.Bottom - 1 Step aSize
            For aX As Integer = aBounds.Left To aBounds.Right - 1 Step aSize
                Dim aArea As New ScratchArea
                aArea.m_Rect = Rectangle.Intersect(New Rectangle(aX, aY, aSize, aSize), aBounds)
                aArea.m_Done = False
                m_AreasList.Add(aArea)
            Next
        Next
    End Sub

End Class
