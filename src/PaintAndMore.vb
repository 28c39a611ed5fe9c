' A five-frame picture book editor: each frame owns a bitmap in m_DrawImage, an optional sound in
' m_SndFiles and animated sprites in m_Animations tagged with the frame index. Mouse events paint
' the chosen tool into the current frame's bitmap through m_DrawGfx, or drop stamps, text and
' animations onto it. Paint_Paint then layers bars, bitmap, animations, the floating stamp and the
' buttons onto the form. A timer state machine plays the frames in turn with their sounds and
' animations. SaveScene and LoadScene turn a scene into a line-based text file plus PNG images.
Imports System.Runtime.InteropServices

Public Class PaintAndMore : Inherits GameBaseForm
    ''' <summary>
    ''' The gdi32 declarations below are used only by FloodFill.
    ''' </summary>
    Private Declare Function CreateCompatibleDC Lib "gdi32" Alias "CreateCompatibleDC" (ByVal hdc As IntPtr) As IntPtr
    Private Declare Function CreateDIBSection Lib "gdi32" Alias "CreateDIBSection" (ByVal hdc As IntPtr, ByRef pBitmapInfo As BITMAPINFOHEADER, ByVal un As Integer, ByRef lplpVoid As IntPtr, ByVal handle As Integer, ByVal dw As Integer) As IntPtr
    Private Declare Function BitBlt Lib "gdi32" Alias "BitBlt" (ByVal hDestDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Private Declare Function ExtFloodFill Lib "gdi32" Alias "ExtFloodFill" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer, ByVal wFillType As Integer) As Integer
    Private Declare Function CreateSolidBrush Lib "gdi32" Alias "CreateSolidBrush" (ByVal crColor As Integer) As IntPtr
    Private Declare Function GetPixel Lib "gdi32" Alias "GetPixel" (ByVal hdc As IntPtr, ByVal X As Integer, ByVal Y As Integer) As Integer
    Private Declare Function SelectObject Lib "gdi32" Alias "SelectObject" (ByVal hdc As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Private Declare Function DeleteObject Lib "gdi32" Alias "DeleteObject" (ByVal hObject As IntPtr) As Integer
    Private Declare Function DeleteDC Lib "gdi32" Alias "DeleteDC" (ByVal hdc As IntPtr) As Integer
    Private Declare Function GdiFlush Lib "gdi32" Alias "GdiFlush" () As Integer

    ''' <summary>
    ''' The values equal the main button IDs 0 to 5, so MouseDown passes a button's m_ID straight to
    ''' MainButtonClick, and Paint_Paint compares m_ID with m_DrawType to place the highlight.
    ''' </summary>
    Private Enum DrawType
        BRUSH = 0
        FILL = 1
        BACKGROUND = 2
        STAMP = 3
        ANIMATION = 4
        TEXT = 5
    End Enum

    ''' <summary>
    ''' The values equal the size button IDs. SizeButtonClick turns them into pen widths 4 + id * 8,
    ''' giving 4, 12, 20 and 28. SetStampSize turns them into sprite heights and font sizes.
    ''' </summary>
    Private Enum DrawSize
        SMALL = 0
        MEDIUM = 1
        LARGE = 2
        XLARGE = 3
    End Enum

    ''' <summary>
    ''' The values equal the IDs of the seven function buttons, in load order.
    ''' </summary>
    Private Enum FunctionType
        SAVE = 0
        LOAD = 1
        UNDO = 2
        CLEAR = 3
        PRINT = 4
        SOUND = 5
        RECORD = 6
    End Enum

    ''' <summary>
    ''' These are the states of playback. Each PlayTimer_Tick handles one state, then sets the next
    ''' state and the delay before it.
    ''' </summary>
    Private Enum PlayEvent
        PREP = 0
        IMG = 1
        SND = 2
        ANIM = 3
        NEXTFRAME = 4
        ENDPLAY = 5
    End Enum

    ''' <summary>
    ''' The layout mirrors the Win32 BITMAPINFOHEADER and is passed ByRef to CreateDIBSection, so
    ''' field order and sizes must stay as they are.
    ''' </summary>
    Private Structure BITMAPINFOHEADER
        Dim biSize As Integer
        Dim biWidth As Integer
        Dim biHeight As Integer
        Dim biPlanes As Short
        Dim biBitCount As Short
        Dim biCompression As Integer
        Dim biSizeImage As Integer
        Dim biXPelsPerMeter As Integer
        Dim biYPelsPerMeter As Integer
        Dim biClrUsed As Integer
        Dim biClrImportant As Integer
    End Structure

    Private Const SRCCOPY As Integer = 13369376
    ''' <summary>
    ''' NUM_FRAMES sizes the per-frame arrays and the playback loop. Frame buttons 0 to 4 pick a
    ''' frame and button 5 starts playback. FRAME_TIME is the per-image time in milliseconds passed
    ''' to StartAnim, and it is also used to compute how long playback waits.
    ''' </summary>
    Private Const NUM_FRAMES As Integer = 5
    Private Const FRAME_TIME As Integer = 300

    Private m_PaintName As String = g_Profile.m_Name & "-1"
    ''' <summary>
    ''' A slot stays Nothing until SetImageIndex first visits it or LoadScene fills it.
    ''' </summary>
    Private m_DrawImage(NUM_FRAMES - 1) As Bitmap
    Private m_SndFiles(NUM_FRAMES - 1) As MMedia
    ''' <summary>
    ''' Holds clones of the current frame's bitmap. It is capped at six by SaveUndoImage and emptied
    ''' whenever the frame changes, because restoring a copy into another frame would mix pictures.
    ''' </summary>
    Private m_UndoImages As New List(Of Bitmap)
    ''' <summary>
    ''' Bound to m_DrawImage(m_ImageIndex). Any code that replaces that bitmap (undo, fill, frame
    ''' change) must rebuild it, or drawing goes to the old bitmap.
    ''' </summary>
    Private m_DrawGfx As Graphics
    Private m_DrawArea As Rectangle
    ''' <summary>
    ''' Animations placed on any frame. m_ID holds the frame index, and positions are in form
    ''' coordinates because Paint_Paint draws them on the form directly.
    ''' </summary>
    Private m_Animations As New List(Of SpriteClass)
    ''' <summary>
    ''' During playback, the queue of the current frame's animations still to play.
    ''' </summary>
    Private m_PlayAnims As New List(Of SpriteClass)
    Private m_PlayStopBtn As New SpriteClass
    ''' <summary>
    ''' The floating stamp or text that follows the mouse over the draw area, or Nothing.
    ''' </summary>
    Private m_SelStamp As SpriteClass = Nothing
    ''' <summary>
    ''' The bars around the draw area: 0 left, 1 top, 2 right, 3 bottom, as SetupForm places them.
    ''' </summary>
    Private m_Frames(3) As SpriteClass
    Private m_MainButtons As New List(Of SpriteClass)
    Private m_FunctionButtons As New List(Of SpriteClass)
    Private m_FrameButtons As New List(Of SpriteClass)
    Private m_SizeButtons As New List(Of SpriteClass)
    Private m_ColorButtons As New List(Of SpriteClass)
    Private m_SelMainBtn As New SpriteClass
    Private m_SelColorBtn As New SpriteClass
    Private m_DrawType As DrawType = DrawType.BRUSH
    ''' <summary>
    ''' The tool of the last press inside the draw area. Undo uses it to remove the last animation
    ''' instead of restoring a bitmap.
    ''' </summary>
    Private m_LastType As DrawType = DrawType.BRUSH
    Private m_DrawSize As DrawSize = DrawSize.MEDIUM
    Private m_BrushPen As Pen = New Pen(Color.Black, 2)
    Private m_FillPen As Pen = New Pen(Color.Black, 2)
    ''' <summary>
    ''' Draw-area-local position of the previous brush point. It is reset to Point.Empty on mouse
    ''' up, so MouseMove only strokes while the button is held.
    ''' </summary>
    Private m_LastPoint As New Point
    ''' <summary>
    ''' The colour button that gets the highlight. While the rainbow timer runs it stays on the last
    ''' button even though the colour changes.
    ''' </summary>
    Private m_SelColorId As Integer = 0
    Private m_ImageIndex As Integer = 0
    Private m_DrawSnd As New MMedia
    Private m_PlayTimer As New Timer
    Private m_RainBowTimer As New Timer
    Private m_PlayEvent As PlayEvent = PlayEvent.PREP
    Private m_StampForm As New PaintAndMoreStamps

    ''' <summary>
    ''' Loading is deferred to the Load event because the layout depends on the form's client size.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "puzzle"
        m_GameName = "paintandmore"
        AddHandler Me.Load, AddressOf Paint_Load
    End Sub

    ''' <summary>
    ''' Timers are stopped and unhooked before sprites and pens are released, so no tick can run
    ''' against released objects.
    ''' </summary>
    Private Sub Paint_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_PlayTimer.Stop()
        m_RainBowTimer.Stop()
        AnimTimer.Stop()
        RemoveHandler m_PlayTimer.Tick, AddressOf PlayTimer_Tick
        RemoveHandler m_RainBowTimer.Tick, AddressOf RainBowTimer_Tick
        CleanUpSpriteList(m_MainButtons)
        CleanUpSpriteList(m_FunctionButtons)
        CleanUpSpriteList(m_FrameButtons)
        CleanUpSpriteList(m_SizeButtons)
        CleanUpSpriteList(m_ColorButtons)
        m_BrushPen.Dispose()
        m_FillPen.Dispose()
        If (m_SelStamp IsNot Nothing) Then m_SelStamp.CleanUp()
        m_PlayStopBtn.CleanUp()
        m_SelMainBtn.CleanUp()
        m_SelColorBtn.CleanUp()
        m_StampForm.Dispose()
        m_DrawSnd.CloseMedia()
    End Sub

    ''' <summary>
    ''' Sprite IDs follow load order, which is what lets MouseDown map a button to the enum values
    ''' above. Buttons loaded with an "a" and a "b" image use frame 0 for normal and frame 1 for
    ''' highlighted.
    ''' </summary>
    Private Sub LoadGfx()
        Dim i As Integer, t As SpriteClass, p As Integer
        BackColor = Color.FromArgb(66, 106, 161)

        ' Bars 0 to 3 are sized and placed later in SetupForm.
        For i = 0 To 3
            m_Frames(i) = New SpriteClass()
            m_Frames(i).Load(AppPath() & "gfx\paintandmore\frame" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next
        'Main buttons
        For i = 0 To 5
            t = New SpriteClass()
            t.Load(AppPath() & "gfx\paintandmore\buttons\mainbtn" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            t.m_ID = i
            m_MainButtons.Add(t)
        Next
        'Function buttons
        For i = 0 To 6
            t = New SpriteClass()
            t.Load(AppPath() & "gfx\paintandmore\buttons\functionbtn" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
            t.m_ID = i
            m_FunctionButtons.Add(t)
        Next
        'Frame buttons
        For i = 0 To 5
            t = New SpriteClass()
            t.Load(AppPath() & "gfx\paintandmore\buttons\framebtn" & i.ToString & "a.png", g_WPerc, g_HPerc, Me)
            t.Load(AppPath() & "gfx\paintandmore\buttons\framebtn" & i.ToString & "b.png", g_WPerc, g_HPerc, Me)
            t.m_ID = i
            m_FrameButtons.Add(t)
        Next
        'Size buttons
        For i = 0 To 3
            t = New SpriteClass()
            t.Load(AppPath() & "gfx\paintandmore\buttons\sizebtn" & i.ToString & "a.png", g_WPerc, g_HPerc, Me)
            t.Load(AppPath() & "gfx\paintandmore\buttons\sizebtn" & i.ToString & "b.png", g_WPerc, g_HPerc, Me)
            t.m_ID = i
            m_SizeButtons.Add(t)
        Next
        ' Fifteen colour buttons, with file numbers padded to two digits (colorbtn00 to
        ' colorbtn14). ColorButtonClick treats the last one as the rainbow button.
        For p = 0 To 14
            t = New SpriteClass()
            If (p < 10) Then
                t.Load(AppPath() & "gfx\paintandmore\buttons\colors\colorbtn0" & p.ToString & ".png", g_WPerc, g_HPerc, Me)
            Else
                t.Load(AppPath() & "gfx\paintandmore\buttons\colors\colorbtn" & p.ToString & ".png", g_WPerc, g_HPerc, Me)
            End If
            t.m_ID = p
            m_ColorButtons.Add(t)
        Next
        'Play buttons
        m_PlayStopBtn.Load(AppPath() & "gfx\buttons\stop0.png", g_WPerc, g_HPerc, Me)
        m_PlayStopBtn.Load(AppPath() & "gfx\buttons\stop1.png", g_WPerc, g_HPerc, Me)
        'Selected button
        m_SelMainBtn.Load(AppPath() & "gfx\paintandmore\buttons\selectedmain0.png", g_WPerc, g_HPerc, Me)
        m_SelMainBtn.Load(AppPath() & "gfx\paintandmore\buttons\selectedmain1.png", g_WPerc, g_HPerc, Me)
        'Selected color button
        m_SelColorBtn.Load(AppPath() & "gfx\paintandmore\buttons\selectedcolor.png", g_WPerc, g_HPerc, Me)

    End Sub

    ''' <summary>
    ''' Lays out every sprite once m_DrawArea is known. The 196-wide left column, 220-wide right
    ''' column and 113-high top and bottom bands are the same figures Paint_Load uses to size the
    ''' draw area.
    ''' </summary>
    Private Sub SetupForm()
        Dim i As Integer, xPos As Integer, yPos As Integer, nWidth As Integer
        Dim sH As Single

        SetupCommonInterface(Me, True)
        ToogleCommonButtons(True, False, False, False)
        ToogleCommonExtras(False, False)
        ' The side bars are as tall as the area plus both horizontal bars, so they cover the
        ' corners. The top and bottom bars are 2 wider than the area.
        m_Frames(0).SetHeight(m_DrawArea.Height + (m_Frames(1).m_Rect.Height * 2), True)
        m_Frames(2).SetHeight(m_DrawArea.Height + (m_Frames(1).m_Rect.Height * 2), True)
        m_Frames(1).SetDim(m_DrawArea.Width + 2, 19 * g_HPerc)
        m_Frames(3).SetDim(m_DrawArea.Width + 2, 19 * g_HPerc)
        m_Frames(0).SetPos(m_DrawArea.X - m_Frames(0).m_Rect.Width, m_DrawArea.Y + (m_DrawArea.Height * 0.5) - (m_Frames(0).m_Rect.Height * 0.5))
        m_Frames(1).SetPos(m_DrawArea.X + (m_DrawArea.Width * 0.5) - (m_Frames(1).m_Rect.Width * 0.5), m_DrawArea.Y - m_Frames(1).m_Rect.Height)
        m_Frames(2).SetPos(m_DrawArea.Right, m_Frames(0).m_Rect.Y)
        m_Frames(3).SetPos(m_Frames(1).m_Rect.X, m_DrawArea.Bottom)
        'Set up main buttons
        xPos = (196 * g_WPerc * 0.5) - (m_MainButtons(0).m_Rect.Width * 0.5)
        yPos = m_DrawArea.Y
        For i = 0 To m_MainButtons.Count - 1
            m_MainButtons(i).SetPos(xPos, yPos)
            yPos += m_MainButtons(i).m_Rect.Height + (1 * g_HPerc)
        Next
        'Set up function buttons
        xPos = Me.ClientRectangle.Width - (220 * g_WPerc * 0.5) - (m_FunctionButtons(0).m_Rect.Width * 0.5)
        yPos = m_DrawArea.Y - (m_FunctionButtons(0).m_Rect.Height * 0.5)
        For i = 0 To m_FunctionButtons.Count - 1
            m_FunctionButtons(i).SetPos(xPos, yPos)
            yPos += m_FunctionButtons(i).m_Rect.Height + (1 * g_HPerc)
        Next
        'Set up frame buttons, get width straight first
        nWidth = (6 * m_FrameButtons(0).m_Rect.Width) + ((m_FrameButtons(0).m_Rect.Width * 0.25) * 5)
        xPos = (Me.ClientRectangle.Width * 0.5) - (nWidth * 0.5)
        yPos = (113 * g_HPerc * 0.5) - (m_FrameButtons(0).m_Rect.Height * 0.5)
        For i = 0 To m_FrameButtons.Count - 1
            m_FrameButtons(i).SetPos(xPos, yPos)
            xPos += m_FrameButtons(i).m_Rect.Width * 1.25
        Next
        'Set up size buttons
        xPos = m_MainButtons(0).m_Rect.X
        ' Size buttons are vertically centred in the bottom band and start at the left column's x.
        yPos = Me.ClientRectangle.Height - (113 * g_HPerc * 0.5) - (m_SizeButtons(0).m_Rect.Height * 0.5)
        For i = 0 To m_SizeButtons.Count - 1
            m_SizeButtons(i).SetPos(xPos, yPos)
            xPos += m_SizeButtons(i).m_Rect.Width + (5 * g_WPerc)
        Next
        'Set up color buttons
        'First shrink the height until they fit on the screen
        sH = m_ColorButtons(0).m_Rect.Height
        nWidth = CInt(m_ColorButtons.Count * m_ColorButtons(0).m_Rect.Width)
        Do
            m_ColorButtons(0).SetHeight(sH, True)
            xPos = CInt(m_SizeButtons(m_SizeButtons.Count - 1).m_Rect.Right + (50 * g_WPerc))
            yPos = Me.ClientRectangle.Height - (113 * g_HPerc * 0.5) - (m_ColorButtons(0).m_Rect.Height * 0.5)
            nWidth = CInt(m_ColorButtons.Count * m_ColorButtons(0).m_Rect.Width)
            sH -= 1
        Loop Until (xPos + nWidth) <= m_Frames(2).m_Rect.Right
        'When the above len statement is true, the correct height has been found and set in loop
        For i = 0 To m_ColorButtons.Count - 1
            m_ColorButtons(i).SetHeight(m_ColorButtons(0).m_Rect.Height, True)
            m_ColorButtons(i).SetPos(xPos, yPos)
            m_SelColorBtn.SetHeight(sH, True)
            xPos += m_ColorButtons(i).m_Rect.Width
        Next
        'Set up stamp
        m_StampForm.Width = CInt(Me.ClientRectangle.Width * 0.65)
        m_StampForm.Height = CInt(Me.ClientRectangle.Height * 0.65)
        ' The play/stop button copies the common stop button's size and mirrors its offset to the
        ' right edge. It stays hidden until playback swaps the two.
        m_PlayStopBtn.SetRect(m_StopBtn.m_Rect)
        m_PlayStopBtn.SetPos(Me.ClientRectangle.Width - m_PlayStopBtn.m_Rect.Width - m_StopBtn.m_Rect.X, m_StopBtn.m_Rect.Y)
        m_PlayStopBtn.m_bVisible = False
    End Sub

    ''' <summary>
    ''' Builds a fresh sprite into aStamp, replacing the caller's reference. A multi-frame selection
    ''' loads files named base0.png to base10.png, skipping missing ones, where the base is taken
    ''' from the source's m_TextData. A single-frame selection loads the source's path. The
    ''' frame-count test uses the dialog's current selection, not aSourceStamp.
    ''' </summary>
    Private Sub LoadStamp(ByRef aStamp As SpriteClass, ByRef aSourceStamp As SpriteClass)
        Dim file As String, i As Integer

        aStamp = New SpriteClass
        If (m_StampForm.m_Selected.GetNumFrames > 1) Then
            file = aSourceStamp.m_TextData
            For i = 0 To 10
                Dim f As String = file & i.ToString & ".png"
                If (System.IO.File.Exists(f)) Then
                    aStamp.Load(f, g_WPerc, g_HPerc, Me)
                End If
                aStamp.m_TextData = file 'Sprite will set value to current file name, wich we dont want. So restore it
            Next
        Else
            aStamp.Load(aSourceStamp.m_Path, g_WPerc, g_HPerc, Me)
        End If
        SetStampSize(aStamp, m_DrawSize)
        aStamp.LoadSound(aSourceStamp.m_Sound)
        ' Centres the stamp in the draw area. With the area at (206,132) and 588x504, a 100x80
        ' stamp lands at (450,344).
        aStamp.SetPos(m_DrawArea.X + (m_DrawArea.Width * 0.5) - (aStamp.m_Rect.Width * 0.5), _
                      m_DrawArea.Y + (m_DrawArea.Height * 0.5) - (aStamp.m_Rect.Height * 0.5))
        ' Ties the sprite to the frame that is current when it is created.
        aStamp.m_ID = m_ImageIndex
    End Sub

    Private Sub MainButtonClick(anId As DrawType)
        m_DrawType = anId
        Select Case m_DrawType
            Case DrawType.STAMP, DrawType.ANIMATION
                Refresh()
                CleanUpStamp()
                If (m_DrawType = DrawType.STAMP) Then m_StampForm.m_StampType = PaintAndMoreStamps.StampType.IMAGES
                If (m_DrawType = DrawType.ANIMATION) Then m_StampForm.m_StampType = PaintAndMoreStamps.StampType.ANIMATIONS
                ' The dialog is modal. If nothing was chosen, the method returns with no stamp,
                ' since CleanUpStamp already removed the old one.
                m_StampForm.ShowDialog(Me)
                If (m_StampForm.m_Selected Is Nothing) Then Return
                LoadStamp(m_SelStamp, m_StampForm.m_Selected)

            Case DrawType.BACKGROUND
                Refresh()
                CleanUpStamp()
                m_StampForm.m_StampType = PaintAndMoreStamps.StampType.BACKGROUND
                m_StampForm.Width = CInt(Me.ClientRectangle.Width * 0.65)
                m_StampForm.Height = CInt(Me.ClientRectangle.Height * 0.65)
                m_StampForm.ShowDialog(Me)
                If (m_StampForm.m_Selected Is Nothing) Then Return
                ' The background goes straight into the frame bitmap. m_DrawGfx's origin is the
                ' area's top-left, so the rectangle is sized to the area and then moved to 0,0.
                Dim temp As New SpriteClass
                temp.Load(m_StampForm.m_Selected.m_Path, g_WPerc, g_HPerc, Me)
                temp.SetRect(m_DrawArea)
                temp.m_Rect.X = 0
                temp.m_Rect.Y = 0
                temp.Draw(m_DrawGfx, False)
                temp.CleanUp()
                temp = Nothing
                ' Switches back to the brush tool, since BACKGROUND has no press action in
                ' MouseDown. This also moves the main button highlight.
                MainButtonClick(DrawType.BRUSH)

            Case DrawType.TEXT
                CleanUpStamp()
                ' Empty input leaves no text stamp; otherwise the text becomes a sprite sized for
                ' the current DrawSize and is edited further in KeyDown.
                If (PaintAndMoreText.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    If (PaintAndMoreText.TextInput.Text.Length > 0) Then
                        m_SelStamp = New SpriteClass
                        m_SelStamp.SetText(PaintAndMoreText.TextInput.Text, True)
                        SetStampSize(m_SelStamp, m_DrawSize)
                    End If
                End If
        End Select
        Refresh()
    End Sub

    Private Sub FunctionButtonClick(anId As Integer)
        Select Case anId
            Case FunctionType.SAVE
                ' The wait cursor makes MouseDown ignore presses while the save dialog and file
                ' writing run.
                Me.Cursor = Cursors.WaitCursor
                PaintAndMoreText.TextInput.Text = ""
                If (PaintAndMoreText.ShowDialog() = DialogResult.OK) Then
                    If (PaintAndMoreText.TextInput.Text.Length > 0) Then
                        ' The name is filtered to letters. If nothing is left, nothing is saved.
                        Dim s As String = CleanInputString(PaintAndMoreText.TextInput.Text)
                        If (s.Length > 0) Then SaveScene(s)
                    End If
                End If
                Me.Cursor = Cursors.Hand
            Case FunctionType.LOAD
                If (PaintAndMoreLoad.ShowDialog(Me) = DialogResult.OK) Then
                    Me.Cursor = Cursors.WaitCursor
                    LoadScene(PaintAndMoreLoad.m_PaintFile)
                    ' LoadScene leaves m_DrawGfx on the last image it loaded and may leave the
                    ' current slot empty. SetImageIndex rebinds it and creates a white bitmap
                    ' where needed.
                    SetImageIndex(m_ImageIndex)
                    Me.Cursor = Cursors.Default
                    Refresh()
                End If
            Case FunctionType.UNDO
                If (m_LastType = DrawType.ANIMATION) Then
                    'Remove last added animation
                    If (m_Animations.Count > 0) Then m_Animations.RemoveAt(m_Animations.Count - 1)
                Else
                    If (m_UndoImages.Count > 0) Then
                        ' The current bitmap is disposed and replaced by the newest copy, and
                        ' m_DrawGfx is rebuilt because the old Graphics belongs to the disposed
                        ' bitmap.
                        m_DrawImage(m_ImageIndex).Dispose()
                        m_DrawImage(m_ImageIndex) = m_UndoImages(m_UndoImages.Count - 1)
                        m_DrawGfx = Graphics.FromImage(m_DrawImage(m_ImageIndex))
                        m_UndoImages.RemoveAt(m_UndoImages.Count - 1)
                    End If
                End If
            Case FunctionType.CLEAR
                ClearDrawImage()
            Case FunctionType.PRINT
                PrintImage()
            Case FunctionType.SOUND
                If (PaintAndMoreSounds.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                    ' The chosen sound belongs to the current frame and is played again in
                    ' playback's SND step.
                    m_SndFiles(m_ImageIndex).OpenMedia(PaintAndMoreSounds.m_WavFile)
                    m_SndFiles(m_ImageIndex).PlayMedia(False, False)
                End If
                PaintAndMoreSounds.Dispose()
            Case FunctionType.RECORD
                ' Starts the Windows sound recorder to write a WAV named after the profile under
                ' the data sounds folder. Double quotes are stripped from the name so the quoted
                ' /file argument stays intact.
                Dim p As New Process
                p.StartInfo.FileName = "C:\Windows\System32\SoundRecorder.exe"
                p.StartInfo.WorkingDirectory = FilePath(g_DataPath)
                p.StartInfo.Arguments = "/file """ & g_DataPath & "paintandmore\sounds\" & Replace(g_Profile.m_Name, """", "") & ".wav"""
                p.Start()
        End Select
        Refresh()
    End Sub

    ''' <summary>
    ''' Highlights the clicked size button and applies its pen width. For example, LARGE (2) gives 4
    ''' + 16 = 20. The fill pen is reset to width 2.
    ''' </summary>
    Private Sub SizeButtonClick(anId As Integer)
        Dim s As SpriteClass
        For Each s In m_SizeButtons
            s.SetFrame(0, True)
            If (s.m_ID = anId) Then s.SetFrame(1, True)
        Next
        m_DrawSize = anId
        m_BrushPen = New Pen(m_BrushPen.Color, 4 + (anId * 8))
        m_FillPen = New Pen(m_FillPen.Color, 2)
    End Sub

    Private Sub ColorButtonClick(anId As Integer, Optional anIsTimerChange As Boolean = False)
        ' The colour is sampled from pixel (20,20) of the button's own image, so the artwork
        ' defines the palette.
        Dim c As Color = m_ColorButtons(anId).GetPixelColor(20, 20)
        m_BrushPen = New Pen(c, m_BrushPen.Width)
        m_FillPen = New Pen(c, m_BrushPen.Width)
        ' Calls from the rainbow timer pass True so they neither stop the timer nor move the
        ' highlight.
        If Not anIsTimerChange Then
            m_RainBowTimer.Stop()
            m_SelColorId = anId
        End If
        ' The last button starts the rainbow timer. A manual click on any other button has already
        ' stopped it above.
        If (anId = m_ColorButtons.Count - 1) Then m_RainBowTimer.Start()
        Refresh()
    End Sub

    Private Sub FrameButtonClick(anId As Integer)
        ' Undo copies are of the frame being left, so they are dropped before switching.
        ClearUndoImages()
        ' Button 5 is play. Tag counts the frame being played, starting at 0, and the 1 ms
        ' interval makes the first state run almost at once.
        If (anId = 5) Then
            m_PlayEvent = PlayEvent.PREP
            m_PlayTimer.Tag = 0
            m_PlayTimer.Interval = 1
            m_PlayTimer.Start()
            Return
        End If
        SetImageIndex(anId)
        Invalidate(m_DrawArea)
    End Sub

    ''' <summary>
    ''' Makes anIndex current. A first visit creates a bitmap the size of the area and clears it to
    ''' white, while a revisit keeps the drawing. The method also highlights the matching frame
    ''' button and binds m_DrawGfx to that bitmap.
    ''' </summary>
    Private Sub SetImageIndex(ByVal anIndex As Integer)
        Dim cls As SpriteClass, b As Boolean = False
        m_ImageIndex = anIndex
        If (m_DrawImage(m_ImageIndex) Is Nothing) Then
            m_DrawImage(m_ImageIndex) = New Bitmap(m_DrawArea.Width, m_DrawArea.Height)
            b = True
        End If
        For Each cls In m_FrameButtons
            cls.SetFrame(0, True)
            If (cls.m_ID = m_ImageIndex) Then cls.SetFrame(1, True)
        Next
        m_DrawGfx = Graphics.FromImage(m_DrawImage(m_ImageIndex))
        If Not b Then Return
        m_DrawGfx.Clear(Color.White)
    End Sub

    ''' <summary>
    ''' Sets both the sprite height (50%, 75%, 100% or 110% of m_OrigH) and the font size (24, 36,
    ''' 48 or 60 times g_HPerc), so one call serves both image and text stamps.
    ''' </summary>
    Private Sub SetStampSize(ByRef aStamp As SpriteClass, aSize As DrawSize)
        If (aSize = DrawSize.XLARGE) Then _
            aStamp.SetHeight(aStamp.m_OrigH * 1.1, True)
        If (aSize = DrawSize.XLARGE) Then aStamp.SetTextFontSize(60 * g_HPerc)
        If (aSize = DrawSize.LARGE) Then _
            aStamp.SetHeight(aStamp.m_OrigH, True)
        If (aSize = DrawSize.LARGE) Then aStamp.SetTextFontSize(48 * g_HPerc)
        If (aSize = DrawSize.MEDIUM) Then _
            aStamp.SetHeight(aStamp.m_OrigH * 0.75, True)
        If (aSize = DrawSize.MEDIUM) Then aStamp.SetTextFontSize(36 * g_HPerc)
        If (aSize = DrawSize.SMALL) Then _
            aStamp.SetHeight(aStamp.m_OrigH * 0.5, True)
        If (aSize = DrawSize.SMALL) Then aStamp.SetTextFontSize(24 * g_HPerc)

        ' The size is stored on the sprite so SaveScene can write it and LoadScene can reapply it.
        aStamp.m_Data(0) = aSize
    End Sub

    ''' <summary>
    ''' Keeps at most six copies. With six stored, the next save disposes and drops the oldest
    ''' before adding the new clone.
    ''' </summary>
    Private Sub SaveUndoImage()
        If (m_UndoImages.Count >= 6) Then
            m_UndoImages(0).Dispose()
            m_UndoImages.RemoveAt(0)
        End If
        m_UndoImages.Add(m_DrawImage(m_ImageIndex).Clone())
    End Sub

    Private Sub ClearUndoImages()
        Dim b As Bitmap
        For Each b In m_UndoImages
            b.Dispose()
        Next
        m_UndoImages.Clear()
    End Sub

    ''' <summary>
    ''' Releases the floating stamp and repaints only when there was one.
    ''' </summary>
    Private Sub CleanUpStamp()
        If (m_SelStamp IsNot Nothing) Then
            m_SelStamp.CleanUp()
            m_SelStamp = Nothing
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The bitmap can be undone, but all animations are removed, those of every frame and not only
    ''' the shown one, and undo does not bring them back.
    ''' </summary>
    Private Sub ClearDrawImage()
        SaveUndoImage()
        m_DrawGfx.Clear(Color.White)
        CleanUpSpriteList(m_Animations)
        Invalidate(m_DrawArea)
    End Sub

    ''' <summary>
    ''' Keeps each character that matches the letter ranges a to ö or A to Ö and drops everything
    ''' else, so "Min bild 2!" becomes "Minbild".
    ''' </summary>
    Private Function CleanInputString(aString As String) As String
        Dim c As String, s As String = "", i As Integer
        For i = 0 To aString.Length - 1
            c = aString(i)
            If (System.Text.RegularExpressions.Regex.IsMatch(c, "[a-ö|A-Ö]+$")) Then s &= c
        Next
        Return s
    End Function

    ''' <summary>
    ''' Only sets the hand cursor over a visible hit and never resets it.
    ''' </summary>
    Private Sub SetHandIfUnder(ByRef aBtnList As List(Of SpriteClass), aPoint As Point)
        Dim cls As SpriteClass
        For Each cls In aBtnList
            If (cls.IsUnder(aPoint.X, aPoint.Y, False)) Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Playback hides the editing controls and frame button 5 but keeps frame buttons 0 to 4, whose
    ''' highlight then shows the frame being played. The play/stop button takes the place of the
    ''' stop button.
    ''' </summary>
    Private Sub ShowAllInterface(aFlag As Boolean)
        ShowHideSpriteList(m_MainButtons, aFlag)
        ShowHideSpriteList(m_FunctionButtons, aFlag)
        ShowHideSpriteList(m_ColorButtons, aFlag)
        ShowHideSpriteList(m_SizeButtons, aFlag)
        m_FrameButtons(5).m_bVisible = aFlag
        m_SelMainBtn.m_bVisible = aFlag
        m_SelColorBtn.m_bVisible = aFlag
        m_StopBtn.m_bVisible = aFlag
        m_PlayStopBtn.m_bVisible = Not aFlag
        Refresh()
    End Sub

    Private Sub ShowHideSpriteList(ByRef aList As List(Of SpriteClass), aFlag As Boolean)
        Dim cls As SpriteClass
        For Each cls In aList
            cls.m_bVisible = aFlag
        Next
    End Sub

    ''' <summary>
    ''' Inside the draw area, p is the point relative to the area. The floating stamp follows the
    ''' cursor in form coordinates because it is drawn on the form.
    ''' </summary>
    Private Sub PaintAndMore_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If (m_DrawArea.Contains(e.X, e.Y)) Then
            Dim p As Point = e.Location
            p.X -= m_DrawArea.X
            p.Y -= m_DrawArea.Y
            If (m_DrawType = DrawType.STAMP Or m_DrawType = DrawType.ANIMATION Or m_DrawType = DrawType.TEXT) _
              AndAlso (m_SelStamp IsNot Nothing) Then
                m_SelStamp.SetPos(e.X - (m_SelStamp.m_Rect.Width * 0.5), e.Y - (m_SelStamp.m_Rect.Height * 0.5))
                m_SelStamp.SetText(m_SelStamp.m_Text, True)
            End If
            ' While the button is held, brush strokes fill the gap from the previous point, and
            ' the previous point then moves to p.
            If Not m_LastPoint.IsEmpty Then
                If (m_DrawType = DrawType.BRUSH) Then DrawBrushPoints(p.X, p.Y)
                m_LastPoint = p
            End If
            ' Lets pending events run between moves so the stroke keeps up with the mouse.
            Application.DoEvents()
            Invalidate(m_DrawArea)
            Return
        End If

        ' Leaving the draw area discards the floating stamp. The rest updates hover feedback for
        ' the buttons and the play/stop button.
        CleanUpStamp()
        SetHandIfUnder(m_MainButtons, e.Location)
        SetHandIfUnder(m_FunctionButtons, e.Location)
        SetHandIfUnder(m_FrameButtons, e.Location)
        SetHandIfUnder(m_SizeButtons, e.Location)
        SetHandIfUnder(m_ColorButtons, e.Location)
        If Not m_PlayStopBtn.IsUnder(e.X, e.Y, False) Then
            m_PlayStopBtn.SetFrame(0, True)
            Return
        End If
        m_PlayStopBtn.SetFrame(1, True)
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub PaintAndMore_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim cls As SpriteClass
        ' Presses are ignored while a wait cursor shows a fill or save in progress.
        If (Me.Cursor = Cursors.WaitCursor) Then Return
        If (m_DrawArea.Contains(e.X, e.Y)) Then
            m_LastPoint = e.Location
            m_LastPoint.X -= m_DrawArea.Left
            m_LastPoint.Y -= m_DrawArea.Top
            Select Case m_DrawType
                Case DrawType.BRUSH
                    SaveUndoImage()
                    ' A press alone leaves a dot, and the undo copy is taken before the stroke
                    ' starts.
                    m_DrawGfx.DrawEllipse(m_BrushPen, m_LastPoint.X, m_LastPoint.Y, m_BrushPen.Width, m_BrushPen.Width)
                Case DrawType.FILL
                    Me.Cursor = Cursors.WaitCursor
                    SaveUndoImage()
                    ' FloodFill replaces the array slot through its ByRef parameter, so m_DrawGfx
                    ' must be rebuilt for the new bitmap.
                    FloodFill(m_DrawImage(m_ImageIndex), m_FillPen.Color, m_LastPoint)
                    m_DrawGfx = Graphics.FromImage(m_DrawImage(m_ImageIndex))
                    Refresh()
                    Me.Cursor = Cursors.Default
                Case DrawType.STAMP, DrawType.TEXT
                    If (m_SelStamp Is Nothing) Then Return
                    SaveUndoImage()
                    If (m_SelStamp.SoundLen() > 0) Then
                        m_SelStamp.PlaySound()
                    Else
                        ' With no sound of its own, the stamp plays one of stamp0.wav to
                        ' stamp3.wav, because Next's upper bound is exclusive.
                        m_DrawSnd.OpenMedia(AppPath() & "sfx\paintandmore\stamp" & m_Rnd.Next(0, 4) & ".wav")
                        m_DrawSnd.PlayMedia(False, False)
                    End If
                    ' The stamp is committed at area-local coordinates because it is drawn into
                    ' the bitmap, unlike the form-coordinate preview.
                    m_SelStamp.SetPos(m_LastPoint.X - (m_SelStamp.m_Rect.Width * 0.5), m_LastPoint.Y - (m_SelStamp.m_Rect.Height * 0.5))
                    m_SelStamp.SetText(m_SelStamp.m_Text, True)
                    m_SelStamp.Draw(m_DrawGfx, False)
                    m_SelStamp.DrawString(m_DrawGfx, False)
                Case DrawType.ANIMATION
                    If (m_SelStamp Is Nothing) Then Return
                    ' Each press adds a separate copy in form coordinates, tied to the current
                    ' frame and started at once. Undo with m_LastType ANIMATION removes the newest
                    ' one.
                    Dim s As New SpriteClass
                    LoadStamp(s, m_SelStamp)
                    s.SetPos(e.X - (s.m_Rect.Width * 0.5), e.Y - (s.m_Rect.Height * 0.5))
                    s.StartAnim(FRAME_TIME, Me)
                    s.PlaySound()
                    m_Animations.Add(s)
            End Select
            m_LastType = m_DrawType
        End If
        ' Button lists are checked in this order and the first hit handles the press.
        For Each cls In m_MainButtons
            If (cls.IsUnder(e.X, e.Y, False)) Then
                MainButtonClick(cls.m_ID)
                Return
            End If
        Next
        For Each cls In m_FunctionButtons
            If (cls.IsUnder(e.X, e.Y, False)) Then
                FunctionButtonClick(cls.m_ID)
                Return
            End If
        Next
        For Each cls In m_SizeButtons
            If (cls.IsUnder(e.X, e.Y, False)) Then
                SizeButtonClick(cls.m_ID)
                Return
            End If
        Next
        For Each cls In m_ColorButtons
            If (cls.IsUnder(e.X, e.Y, False)) Then
                ColorButtonClick(cls.m_ID, False)
                Return
            End If
        Next
        For Each cls In m_FrameButtons
            If (cls.IsUnder(e.X, e.Y, False)) Then
                FrameButtonClick(cls.m_ID)
                Return
            End If
        Next
        ' Forces the playback state to ENDPLAY, which the next tick handles about 1 ms later.
        If (m_PlayStopBtn.IsUnder(e.X, e.Y, False)) Then
            m_PlayTimer.Interval = 1
            m_PlayEvent = PlayEvent.ENDPLAY
        End If
    End Sub

    Private Sub PaintAndMore_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        m_LastPoint = Point.Empty
    End Sub

    Private Sub PaintAndMore_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Edits the floating text stamp from the keyboard: Backspace removes the last character,
        ' Space adds a blank and Enter adds a line break. Other keys are ignored here.
        If (m_DrawType = DrawType.TEXT) Then
            If (m_SelStamp Is Nothing) Then Return
            If (e.KeyCode = Keys.Back) AndAlso (m_SelStamp.m_Text.Length > 0) Then
                m_SelStamp.m_Text = m_SelStamp.m_Text.Substring(0, m_SelStamp.m_Text.Length - 1)
            End If
            If (e.KeyCode = Keys.Space) Then m_SelStamp.m_Text &= " "
            If (e.KeyCode = Keys.Enter) Then m_SelStamp.m_Text &= vbCrLf
            Refresh()
        End If
    End Sub

    Private Sub PlayTimer_Tick(sender As Object, e As EventArgs)
        ' c is the frame being played, read from Tag. Each tick runs one state: PREP hides the
        ' interface and queues that frame's animations, IMG shows the frame, SND plays its sound,
        ' ANIM plays the queued animations one at a time, and NEXTFRAME moves on.
        Dim c As Integer = CInt(m_PlayTimer.Tag)
        Select Case m_PlayEvent
            Case PlayEvent.PREP
                ShowAllInterface(False)
                m_PlayAnims.Clear()
                For Each s As SpriteClass In m_Animations
                    If (s.m_ID = c) Then m_PlayAnims.Add(s)
                Next
                m_PlayTimer.Interval = 1
                m_PlayEvent = PlayEvent.IMG
            Case PlayEvent.IMG
                SetImageIndex(c)
                Refresh()
                m_PlayTimer.Interval = 50
                m_PlayEvent = PlayEvent.SND
            Case PlayEvent.SND
                ' Waits the sound's length plus 50 ms before the animations start.
                m_PlayTimer.Interval = m_SndFiles(c).Length + 50
                m_SndFiles(c).PlayMedia(False, False)
                m_PlayEvent = PlayEvent.ANIM
            Case PlayEvent.ANIM
                If (m_PlayAnims.Count > 0) Then
                    Dim numF As Integer = m_PlayAnims(0).GetNumFrames()
                    m_PlayAnims(0).PlaySound()
                    m_PlayAnims(0).StartAnim(FRAME_TIME, Me)
                    m_PlayAnims.RemoveAt(0)
                    ' Waits until this animation has run through before starting the next. Four
                    ' frames give 4 * 300 + 50 = 1250 ms.
                    m_PlayTimer.Interval = (numF * FRAME_TIME) + 50
                Else
                    ' After the last animation, the frame stays on screen for one more second.
                    m_PlayTimer.Interval = 1000
                    m_PlayEvent = PlayEvent.NEXTFRAME
                End If
            Case PlayEvent.NEXTFRAME
                ' Tag is an Object, so the increment is late-bound. After frame index 4 the count
                ' reaches 5 and playback ends.
                m_PlayTimer.Tag += 1
                m_PlayTimer.Interval = 1
                ' Reaching NUM_FRAMES ends the show.
                If (m_PlayTimer.Tag >= NUM_FRAMES) Then
                    m_PlayEvent = PlayEvent.ENDPLAY
                Else
                    m_PlayEvent = PlayEvent.PREP
                End If
            Case PlayEvent.ENDPLAY
                m_PlayTimer.Stop()
                m_PlayTimer.Tag = 0
                ShowAllInterface(True)
        End Select
    End Sub

    ''' <summary>
    ''' Only while the brush or fill tool is active, each tick picks a random colour. With 15
    ''' buttons, Next(0, 13) yields 0 to 12, so the last two buttons are never picked and the timer
    ''' keeps running.
    ''' </summary>
    Private Sub RainBowTimer_Tick(sender As Object, e As EventArgs)
        Dim i As Integer
        If (m_DrawType = DrawType.BRUSH Or m_DrawType = DrawType.FILL) Then
            i = m_Rnd.Next(0, m_ColorButtons.Count - 2)
            m_SelColorId = m_ColorButtons.Count - 1
            ColorButtonClick(i, True)
        End If
    End Sub

    ''' <summary>
    ''' Empties every frame slot, sound, animation and undo copy before a scene is loaded.
    ''' </summary>
    Private Sub ClearScene()
        Dim i As Integer
        For i = 0 To NUM_FRAMES - 1
            If (m_DrawImage(i) IsNot Nothing) Then m_DrawImage(i).Dispose()
            m_DrawImage(i) = Nothing
            m_SndFiles(i).CloseMedia()
        Next
        CleanUpSpriteList(m_Animations)
        ' Undo copies belong to the scene being replaced.
        ClearUndoImages()
    End Sub

    ''' <summary>
    ''' The file holds five lines of frame image names (from the language folder), then five lines
    ''' of sound names (from its audio subfolder). After that come six-line records per animation:
    ''' file name, frame ID, size ID, frame count, x ratio and y ratio. A missing image leaves its
    ''' slot Nothing.
    ''' </summary>
    Private Function LoadScene(aFilePath As String) As Boolean
        Dim f As New System.IO.FileInfo(aFilePath), sr As System.IO.StreamReader, dir As String, rf As String, i As Integer
        Dim img As Bitmap, ln As String, name As String, snd As String, cls As SpriteClass
        Dim frameId As Integer, numf As Integer, sizeId As Integer, xPos As Single, yPos As Single, path As String

        If Not f.Exists Then Return False
        ClearScene()
        Try
            sr = New System.IO.StreamReader(f.FullName, System.Text.Encoding.UTF8)
            dir = g_DataPath & "paintandmore\" & g_Lang & "\"
            For i = 0 To NUM_FRAMES - 1
                rf = sr.ReadLine()
                If (System.IO.File.Exists(dir & rf)) Then
                    img = Bitmap.FromFile(FilePath(dir & rf))
                    m_DrawImage(i) = New Bitmap(m_DrawArea.Width, m_DrawArea.Height)
                    m_DrawGfx = Graphics.FromImage(m_DrawImage(i))
                    m_DrawGfx.DrawImage(img, 0, 0, m_DrawArea.Width, m_DrawArea.Height)
                    img.Dispose()
                End If
            Next
            dir = g_DataPath & "paintandmore\" & g_Lang & "\audio\"
            For i = 0 To NUM_FRAMES - 1
                rf = sr.ReadLine()
                If (System.IO.File.Exists(dir & rf)) Then m_SndFiles(i).OpenMedia(dir & rf)
            Next

            dir = AppPath() & "gfx\paintandmore\anim\"
            Do Until sr.EndOfStream = True
                ln = sr.ReadLine()
                ' Drops the last five characters, one digit plus ".png", so "fish0.png" yields the
                ' base "fish".
                name = ln.Substring(0, ln.Length - 5)
                ' Reading stops at the first record whose animation file does not exist.
                If System.IO.File.Exists(dir & ln) = False Then Exit Do
                frameId = sr.ReadLine()
                sizeId = sr.ReadLine()
                numf = sr.ReadLine()
                xPos = sr.ReadLine()
                yPos = sr.ReadLine()
                ' Positions are stored as fractions of the draw area, so they rescale to the
                ' current area size.
                xPos *= m_DrawArea.Width
                yPos *= m_DrawArea.Height
                cls = New SpriteClass

                ' Loads base0.png onward and stops at the first missing frame, up to eleven
                ' frames.
                For i = 0 To 10
                    path = dir & name & i.ToString & ".png"
                    If Not System.IO.File.Exists(path) Then Exit For
                    cls.Load(path, g_WPerc, g_HPerc, Me)
                Next
                ' The sound sits in the matching sfx folder under the same base name.
                snd = dir.Replace("gfx\paintandmore", "sfx\paintandmore")
                snd &= name & ".wav"
                cls.LoadSound(snd)
                cls.m_RestartAnim = True
                cls.m_ID = frameId
                cls.m_Data(0) = sizeId
                SetStampSize(cls, CType(sizeId, DrawSize))
                cls.SetPos(xPos, yPos)
                m_Animations.Add(cls)
            Loop
            sr.Close()
            sr.Dispose()
        Catch ex As Exception
            If (sr IsNot Nothing) Then sr.Close()
            Return False
        End Try
        Return True
    End Function

    Private Function SaveScene(aFileName As String) As Boolean
        Dim i As Integer = 1, dir As String = g_DataPath & "paintandmore\" & g_Lang & "\", s As System.IO.StreamWriter
        Dim img As Bitmap, ln As String, snd As MMedia, path As String = dir & aFileName & ".pam"
        Dim cls As SpriteClass
        ' If a file with this name exists, the user is asked to confirm. Answering No returns
        ' False without writing anything.
        If (System.IO.File.Exists(path)) Then
            If (MsgBox("Denna finns redan. Vill du spara över?", MsgBoxStyle.YesNo, g_Title) = MsgBoxResult.No) Then Return False
        End If
        Try
            s = New System.IO.StreamWriter(path, False, System.Text.Encoding.UTF8)
            i = 1
            For Each img In m_DrawImage
                If (img IsNot Nothing) Then
                    ' Frames are saved as name-1.png to name-5.png. A frame never visited gets an
                    ' empty line, so the loader always finds five image lines.
                    ln = aFileName & "-" & i.ToString & ".png"
                    img.Save(FilePath(dir & ln), Imaging.ImageFormat.Png)
                    s.WriteLine(ln)
                Else
                    s.WriteLine("")
                End If
                i += 1
            Next
            For Each snd In m_SndFiles
                ' Only file names are written, and LoadScene looks them up in the audio folder.
                s.WriteLine(System.IO.Path.GetFileName(snd.m_Path))
            Next
            For Each cls In m_Animations
                s.WriteLine(System.IO.Path.GetFileName(cls.m_Path))
                s.WriteLine(cls.m_ID)
                s.WriteLine(cls.m_Data(0))
                s.WriteLine(cls.GetNumFrames())
                ' Dividing by the area size stores resolution-independent ratios that LoadScene
                ' multiplies back.
                s.WriteLine(cls.m_Rect.X / m_DrawArea.Width)
                s.WriteLine(cls.m_Rect.Y / m_DrawArea.Height)
            Next
            s.Close()
            s.Dispose()
        Catch ex As Exception
            ' The user is told, so a failed save is not taken for a saved scene.
            If (s IsNot Nothing) Then s.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, g_Title)
            Return False
        End Try
        Return True
    End Function

    Private Sub PrintImage()
        Try
            ' Refresh and DoEvents make sure the form shows the current drawing before
            ' GetFormImage captures it.
            Refresh()
            Application.DoEvents()
            Dim p As New PrintFormClass()
            p.m_DrawRect = m_DrawArea
            p.m_IsLandscape = True
            p.m_CenterH = True
            p.m_CenterW = True
            p.GetFormImage(Me)
            PrintDocument1.DefaultPageSettings.Landscape = True
            AddHandler PrintDocument1.PrintPage, AddressOf p.m_PrintDocument_PrintPage
            AddHandler PrintDocument1.QueryPageSettings, AddressOf p.m_PrintDocument_QueryPageSettings
            If (PrintDialog1.ShowDialog(Me) = DialogResult.OK) Then
                PrintDocument1.PrinterSettings.PrinterName = PrintDialog1.PrinterSettings.PrinterName
                PrintDocument1.Print()
                MsgBox("OK", MsgBoxStyle.Information, g_Title)
            End If
            ' The handlers are removed after each print so they do not pile up on the shared
            ' PrintDocument.
            RemoveHandler PrintDocument1.QueryPageSettings, AddressOf p.m_PrintDocument_QueryPageSettings
            RemoveHandler PrintDocument1.PrintPage, AddressOf p.m_PrintDocument_PrintPage
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the connected region around Pt that has the same colour as the pixel at Pt. The bitmap
    ''' is copied into a 24-bit GDI DIB section, ExtFloodFill runs there, and the result comes back
    ''' as a new Bitmap assigned through the ByRef parameter. Pt is in bitmap coordinates.
    ''' </summary>
    Public Sub FloodFill(ByRef mbmp As Bitmap, ByVal col As Color, ByVal Pt As Point)
        ' Error check
        If mbmp Is Nothing Then Return
        'Do the conversion
        Dim hSrc, hDibW As IntPtr
        Dim bbwbits As IntPtr
        Dim bitw As BITMAPINFOHEADER
        Dim hOldSrc, hOldDibW As IntPtr
        Dim hFillBrush As IntPtr, hOldBrush As IntPtr
        ' Two memory DCs: one holds the source HBITMAP, the other the DIB section that gets
        ' filled.
        hSrc = CreateCompatibleDC(System.IntPtr.Zero)
        hDibW = CreateCompatibleDC(System.IntPtr.Zero)
        'size up the w bmp header for 24 bit
        bitw.biBitCount = 24 '   bit color
        bitw.biHeight = mbmp.Height    'height of bmp
        bitw.biSize = Marshal.SizeOf(bitw)
        bitw.biWidth = mbmp.Width   'width of bmp
        bitw.biPlanes = 1
        'dib w = wt version
        Dim hbmp As IntPtr = mbmp.GetHbitmap
        hOldSrc = SelectObject(hSrc, hbmp)
        Dim hbmpW As IntPtr = CreateDIBSection(hDibW, bitw, 0, bbwbits, 0, 0)
        hOldDibW = SelectObject(hDibW, hbmpW)
        'copy to the WT version
        BitBlt(hDibW, 0, 0, mbmp.Width, mbmp.Height, hSrc, 0, 0, SRCCOPY)
        GdiFlush()
        'Select the new paint color
        hFillBrush = CreateSolidBrush(System.Drawing.ColorTranslator.ToOle(col))
        'new brush = newcolor
        hOldBrush = SelectObject(hDibW, hFillBrush)
        'initial flood fill
        ExtFloodFill(hDibW, Pt.X, Pt.Y, GetPixel(hDibW, Pt.X, Pt.Y), 1)
        'Copy to the WT image
        mbmp = Image.FromHbitmap(hbmpW)
        DeleteObject(hFillBrush)
        DeleteObject(SelectObject(hDibW, hFillBrush))
        DeleteObject(SelectObject(hDibW, hbmpW))
        DeleteObject(SelectObject(hSrc, hbmp))
        DeleteObject(hOldBrush)
        DeleteObject(bbwbits)
        DeleteObject(hOldDibW)
        DeleteObject(hOldSrc)
        DeleteObject(hbmpW)
        DeleteDC(hDibW)
        DeleteDC(hSrc)
        hbmp = Nothing
        hOldBrush = Nothing
        bbwbits = Nothing
        hOldDibW = Nothing
        hOldSrc = Nothing
        hbmpW = Nothing
        hDibW = Nothing
        hSrc = Nothing
        bitw = Nothing

    End Sub

    ''' <summary>
    ''' Joins the previous point to the new one with ellipses spaced three quarters of a pen width
    ''' apart along the longer axis, while the other axis advances proportionally. With a 12 pen
    ''' from (10,10) to (40,19), the x step is 9 and y rises by 2.7 per dot. That gives dots at x
    ''' 10, 19, 28 and 37 with y 10, 12.7, 15.4 and 18.1.
    ''' </summary>
    Private Sub DrawBrushPoints(aNewX As Integer, aNewY As Integer)
        Dim xOff As Integer = 1, yOff As Integer = 1, w As Integer, x As Integer, sX As Single
        Dim sY As Single, h As Single, y As Integer, sH As Single, stepY As Single
        Dim i As Integer
        ' xOff and yOff give the direction of travel on each axis, so the loop steps the right
        ' way.
        If (aNewX < m_LastPoint.X) Then xOff = -1
        If (aNewY < m_LastPoint.Y) Then yOff = -1
        x = Math.Abs(aNewX - m_LastPoint.X)
        y = Math.Abs(aNewY - m_LastPoint.Y)
        w = CInt(m_BrushPen.Width * 0.5)
        'Calulate amount of points to draw beween old - new position
        If (x > y) Then
            sY = m_LastPoint.Y
            h = m_BrushPen.Width * 0.75
            sH = (y / x) * h
            For i = m_LastPoint.X To aNewX Step CInt(h * xOff)
                m_DrawGfx.DrawEllipse(m_BrushPen, i - w, sY - w, m_BrushPen.Width, m_BrushPen.Width)
                sY += (sH * yOff)
            Next
        Else
            sX = m_LastPoint.X
            stepY = m_BrushPen.Width * 0.75
            sH = (x / y) * stepY
            For i = m_LastPoint.Y To aNewY Step CInt(stepY * yOff)
                m_DrawGfx.DrawEllipse(m_BrushPen, sX - w, i - w, m_BrushPen.Width, m_BrushPen.Width)
                sX += (sH * xOff)
            Next
        End If
    End Sub

    ''' <summary>
    ''' At a random interval of 3 to 10 seconds, plays one random animation on the current frame,
    ''' with its sound.
    ''' </summary>
    Private Sub AnimTimer_Tick(sender As System.Object, e As System.EventArgs) Handles AnimTimer.Tick
        Dim list As New List(Of SpriteClass), cls As SpriteClass, id As Integer
        AnimTimer.Interval = m_Rnd.Next(3000, 10000)
        If (m_Animations.Count = 0) Then Return
        For Each cls In m_Animations
            If (cls.m_ID = m_ImageIndex) Then list.Add(cls)
        Next
        If (list.Count = 0) Then Return
        id = m_Rnd.Next(0, list.Count)
        list(id).PlaySound()
        list(id).StartAnim(FRAME_TIME, Me)
    End Sub

    ''' <summary>
    ''' Drawing order sets the stacking: bars and common buttons, then the frame bitmap at the area
    ''' origin, then that frame's animations, then the floating stamp, and the buttons on top.
    ''' </summary>
    Private Sub Paint_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim f As SpriteClass, c As SpriteClass, t As SpriteClass, fs As SpriteClass, fb As SpriteClass
        Dim r As SpriteClass

        For Each f In m_Frames
            f.Draw(e.Graphics, False)
        Next
        DrawCommonButtons(e.Graphics)
        If (m_DrawImage(m_ImageIndex) IsNot Nothing) Then _
            e.Graphics.DrawImageUnscaled(m_DrawImage(m_ImageIndex), New Point(m_DrawArea.X, m_DrawArea.Y))
        For Each c In m_Animations
            If (c.m_ID = m_ImageIndex) Then
                c.Draw(e.Graphics, False)
                c.DrawString(e.Graphics, False)
            End If
        Next
        If (m_SelStamp IsNot Nothing) Then
            m_SelStamp.Draw(e.Graphics, False)
            m_SelStamp.DrawString(e.Graphics, False)
        End If
        'Main buttons
        For Each t In m_MainButtons
            ' Every main button gets the selection backdrop under it, in frame 1 for the current
            ' tool and frame 0 for the others.
            m_SelMainBtn.SetFrame(0, False)
            If (t.m_ID = m_DrawType) Then m_SelMainBtn.SetFrame(1, False)
            m_SelMainBtn.DrawAt(e.Graphics, t.m_Rect)
            t.Draw(e.Graphics, False)
        Next
        For Each fs In m_FunctionButtons
            fs.Draw(e.Graphics, False)
        Next
        For Each fs In m_SizeButtons
            fs.Draw(e.Graphics, False)
        Next
        'Draw colors
        For Each r In m_ColorButtons
            r.Draw(e.Graphics, False)
            ' The selection overlay is drawn after its colour button, so it sits on top.
            If (r.m_ID = m_SelColorId) Then m_SelColorBtn.DrawAt(e.Graphics, r.m_Rect)
        Next
        For Each fb In m_FrameButtons
            fb.Draw(e.Graphics, False)
        Next
        m_PlayStopBtn.Draw(e.Graphics, False)
    End Sub

    Private Sub Paint_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer, bar As Integer, side As Integer
        ' Sound objects are created before anything can open or close them, and graphics are
        ' loaded before the draw area is computed because it needs the side bar width.
        AddHandler m_PlayTimer.Tick, AddressOf PlayTimer_Tick
        AddHandler m_RainBowTimer.Tick, AddressOf RainBowTimer_Tick
        m_RainBowTimer.Interval = 400
        For i = 0 To NUM_FRAMES - 1
            m_SndFiles(i) = New MMedia
        Next
        LoadGfx()
        ' The area is what the button columns (196 and 220 wide) and the top and bottom bands
        ' (113 high) leave, less the frame bars SetupForm puts around it.
        bar = 19 * g_HPerc
        side = m_Frames(0).m_Rect.Width
        ' With g_WPerc and g_HPerc at 1, a 1024x768 client area and side bars 10 wide, the area is
        ' at (206,132) with size 1024 - 416 - 20 = 588 by 768 - 264 = 504.
        m_DrawArea = New Rectangle(196 * g_WPerc + side, 113 * g_HPerc + bar, _
                                   Me.ClientRectangle.Width - (196 + 220) * g_WPerc - (2 * side), Me.ClientRectangle.Height - 2 * ((113 * g_HPerc) + bar))
        ' SetupForm needs m_DrawArea, and SetImageIndex(0) then creates frame 0's white bitmap
        ' before any painting uses it.
        SetupForm()
        SetImageIndex(0)
        ' Applies the size and colour whose buttons start highlighted.
        SizeButtonClick(m_DrawSize)
        ColorButtonClick(m_SelColorId)
        AnimTimer.Start()
    End Sub

End Class
