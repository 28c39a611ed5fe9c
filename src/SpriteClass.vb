Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

''' <summary>
''' A sprite holds one or more frames with position, size, rotation, caption text, sound and speech.
''' Frame 0 is the base state.
''' </summary>
Public Class SpriteClass

    ''' <summary>
    ''' Disposed by CleanBitmaps unless m_bExternal is set.
    ''' </summary>
    Private m_ImageColl As New List(Of Bitmap) 'Frames

    ''' <summary>
    ''' Frame times in milliseconds, one per frame added by LoadFiles.
    ''' </summary>
    Private m_TimeColl As New Microsoft.VisualBasic.Collection 'Frame timers (#602)

    Private m_SpeechMedia As MMedia = Nothing
    Private m_SoundMedia As MMedia = Nothing

    Private m_FrameIndex As Integer = 0

    Public m_bVisible As Boolean = True 'Sprite is visible on the screen
    Public m_bUnscaled As Boolean 'Sprite is not resized, it is as wide as the image
    Public m_bUseSpeech As Boolean = True 'To be played or not
    Public m_bTextVisible As Boolean 'Text is visible, there may be already a background on screen. If it was set to false, the background would be erased
    Public m_bExternal As Boolean 'The image has been loaded and resized somewhere else (avoids duplication for screens with same obj different text)

    Public m_ID As Integer

    Public m_Data(1) As Integer
    Public m_Path As String = ""
    Public m_Sound As String = "" 'File with sound
    Public m_Speech As String = ""
    Public m_TextData As String = ""
    Public m_Text As String = ""

    Private m_DefaultFontName As String = "Comic Sans MS"
    Private m_DefaultFontSize As Integer = 12
    Private m_MaxFontSize As Integer = 160
    Private m_TextFont As Font = Nothing
    Private m_TextBrush As Brush = Nothing

    'March 2013: text stroke (text outline) #569
    Private m_TextStrokePen As New Pen(Color.Black, 2)

    Private m_StringFormat As StringFormat = Nothing
    Private m_bIsPopupText As Boolean 'Sprite is hidden and it only pops up when cursor runs over the area #36
    Private m_bTextStroke As Boolean 'Text is outlined with m_TextStrokePen
    Private m_bTextPattern As Boolean 'Text is filled with a predefined pattern

    Public m_bUseBgColor As Boolean = False
    Public m_bUseBorder As Boolean = False
    Public m_BgBrush As New SolidBrush(Color.White)
    Public m_BorderPen As New Pen(Color.Black, 2)
    'Visually highlight a sprite (#894, for example)
    Public m_bActive As Boolean = False
    Public m_ActiveBrush As New SolidBrush(Color.FromArgb(217, 236, 255))

    Public m_bUseTextBgColor As Boolean = False
    Public m_bUseTextBorder As Boolean = False
    Public m_TextBgBrush As New SolidBrush(Color.White)
    Public m_TextBorderPen As New Pen(Color.Black, 2)

    Public m_Rect As New RectangleF 'Positions Sprite
    Public m_ImageRect As New RectangleF 'Positions image (#346)
    Public m_BgRect As New RectangleF 'Positions background (#347)
    Public m_TextRect As New RectangleF 'Positions text
    Public m_LastRect As New RectangleF 'Remember last position to invalidate it correctly when moving

    Public m_DataRect As New Rectangle 'Original rect as specified in screen xml. Kept only for reference

    Public m_AngleMatrix As New Matrix

    Public m_ImgX As Single = 0
    Public m_ImgY As Single = 0
    ''' <summary>
    ''' Image size as a fraction of the sprite rect; 1 makes the image fill the sprite.
    ''' </summary>
    Public m_ImgWRatio As Single = 1
    Public m_ImgHRatio As Single = 1

    Public m_OrigW As Double = 0
    Public m_OrigH As Double = 0

    'Hit area overrides the bounding box (only 1 rectangle is allowed) (#958, #1170)
    Public m_bUseHitArea As Boolean = False
    Public m_HitX As Double = 0
    Public m_HitY As Double = 0
    Public m_HitW As Double = 0
    Public m_HitH As Double = 0

    'Adobe Flash AS3 style (2013)
    Private m_LastTick As Long = 0

    ''' <summary>
    ''' Applied by Update in proportion to elapsed milliseconds.
    ''' </summary>
    Public m_XMov As Double = 0 'pixels/second
    Public m_YMov As Double = 0
    Public m_AMov As Double = 0
    Public m_ZMov As Double = 0

    'Circular movement
    Public m_XCMov As Double = 0 'pixels/second
    Public m_YCMov As Double = 0
    Public m_Radius As Double = 0
    Public m_Radian As Double = 0

    Public m_Angle As Single = 0

    Public m_XOrigin As Double = 0
    Public m_YOrigin As Double = 0

    Private m_Timer As Timer = Nothing
    Private m_DrawForm As Form
    Private m_FrameTime As Integer = 1
    Public m_LoopAnim As Boolean = False
    Public m_HideAfterAnim As Boolean = False
    Public m_RestartAnim As Boolean = True

    Public Function Load(ByVal aPath As String, ByVal aWPerc As Single, ByVal aHPerc As Single, ByRef aDrawForm As Form) As Boolean

        'ENH 120

        Dim aNewImage As Bitmap
        Dim aOldImage As Bitmap

        If aPath.Length = 0 Then
            Return False
        End If

        Try

            aOldImage = New Bitmap(FilePath(aPath))
            ' Both dimensions are scaled by aHPerc, so the aspect ratio is kept. For example, a
            ' 200x100 file at 0.5 becomes 100x50.
            aNewImage = New Bitmap(CInt(aOldImage.Width * aHPerc), CInt(aOldImage.Height * aHPerc))
            Dim aGraphics As Graphics = Graphics.FromImage(aNewImage)
            aGraphics.DrawImage(aOldImage, 0, 0, aNewImage.Width, aNewImage.Height)
            aGraphics.Dispose()

            m_OrigW = aOldImage.Width
            m_OrigH = aOldImage.Height

            ' Disposing the source bitmap releases the file, which GDI+ keeps locked while the
            ' bitmap is alive.
            aOldImage.Dispose()

        Catch ex As Exception

            ' On any load failure a blank 60x60 frame with a 1-pixel black border is added
            ' instead, so the frame list still grows and the function still returns True.
            ' m_OrigW/m_OrigH keep their previous values.
            aNewImage = New Bitmap(60, 60)
            SetBorder(Color.Black, 1)

        End Try

        m_ImageColl.Add(aNewImage)

        '(#62)
        m_ImgWRatio = 1
        m_ImgHRatio = 1

        'March 2013
        m_bUnscaled = True

        m_DrawForm = aDrawForm

        ' Only the first frame's path is recorded.
        If m_ImageColl.Count = 1 Then 'For backward compatibility
            m_Path = aPath
        End If

        ' Each Load resets the position to 0,0 and the size to the frame just loaded, so sizing
        ' and placing must come after the last frame is loaded.
        m_Rect = New Rectangle(0, 0, aNewImage.Width, aNewImage.Height)
        m_ImageRect = m_Rect
        'March 2013
        m_TextRect = m_Rect
        'Oct 2013: clone last rect as well (#275)
        m_LastRect = m_Rect

        Return True

    End Function

    'March 2013
    Public Sub LoadFiles(ByVal aDirPath As String, ByVal aFilePart As String, ByRef aDrawForm As Form, Optional ByVal aFrameTime As Integer = 250)

        'Nov 2016: time param introduced (ENH 602)
        'Loads every file of the folder that matches the search pattern as a frame

        Dim aFiles As String() = IO.Directory.GetFiles(aDirPath, aFilePart)
        ' Frames play in name order, whatever order the file system lists them in
        Array.Sort(aFiles, StringComparer.OrdinalIgnoreCase)
        Dim aFile As String

        For Each aFile In aFiles

            Load(aFile, g_WPerc, g_HPerc, aDrawForm)
            ' One time entry per file loaded here; frames added through Load or AddBitmap directly
            ' get none.
            m_TimeColl.Add(aFrameTime)

        Next

    End Sub

    Public Sub CleanUp()
        'Oct 2016: clear any timers
        Me.RemoveTimer()

        ' Bitmaps must be released before the lists are cleared, since CleanBitmaps walks the
        ' list.
        Me.CleanBitmaps()
        m_ImageColl.Clear()
        m_TimeColl.Clear()
        ClearItem(m_BgBrush)
        ClearItem(m_BorderPen)
        ClearItem(m_TextBgBrush)
        ClearItem(m_TextBorderPen)
        ClearItem(m_ActiveBrush)
        ClearItem(m_TextFont)
        ClearItem(m_TextBrush)
        ClearItem(m_TextStrokePen) 'March 2013 (#569)
        ClearItem(m_StringFormat)
        ClearItem(m_AngleMatrix)
        ' Media is closed before the references are dropped.
        If m_SpeechMedia IsNot Nothing Then m_SpeechMedia.CloseMedia()

        If m_SoundMedia IsNot Nothing Then m_SoundMedia.CloseMedia()

        m_SpeechMedia = Nothing
        m_SoundMedia = Nothing
        m_FrameIndex = 0

    End Sub

    Public Sub CleanBitmaps()

        'Oct 2013
        Dim aBitmap As Bitmap
        For Each aBitmap In m_ImageColl
            ' Bitmaps shared through SetExternalImages belong to another sprite; disposing them
            ' here would break that sprite's drawing.
            If Not m_bExternal Then
                Me.ClearItem(aBitmap)
            End If
        Next
        m_ImageColl.Clear()
        ' Frames added later start again at the first.
        m_FrameIndex = 0

    End Sub

    'Oct 2013: used to reduce the boilerplate code
    Private Sub ClearItem(ByRef anItem As Object)
        Try
            If anItem IsNot Nothing Then
                anItem.Dispose()
            End If
        Catch ex As Exception
        Finally
            anItem = Nothing
        End Try
    End Sub

    '2015/06 Adobe Flash style update method
    Public Function Update() As Boolean

        Dim aPassedTicks As Long = 0
        ' The first call after construction or ResetTimer moves nothing, because there is no
        ' previous tick yet. For example, m_XMov 120 over 250 ms moves 30 px.
        If (m_LastTick > 0) Then aPassedTicks = Environment.TickCount - m_LastTick

        m_Rect.X += m_XMov * aPassedTicks / 1000
        m_Rect.Y += m_YMov * aPassedTicks / 1000
        m_LastTick = Environment.TickCount

        Return True

    End Function

    Public Sub ResetTimer()
        m_LastTick = 0
    End Sub

    Public Sub AddBitmap(ByRef aBitmap As Bitmap, ByRef aForm As Form)

        Me.m_ImageColl.Add(aBitmap)
        Me.m_DrawForm = aForm
        m_OrigW = aBitmap.Width
        m_OrigH = aBitmap.Height

    End Sub

    Public Sub SetExternalImages(ByRef aSpriteClass As SpriteClass, Optional ByVal aCleanOld As Boolean = True)

        If aCleanOld Then
            Me.CleanBitmaps()
            Me.m_TimeColl.Clear()
        End If

        For Each aBitmap As Bitmap In aSpriteClass.m_ImageColl
            Me.AddBitmap(aBitmap, aSpriteClass.m_DrawForm)
        Next

        ' The same collection object is shared, not copied, so frame times changed through either
        ' sprite are seen by both.
        m_TimeColl = aSpriteClass.m_TimeColl
        Me.m_DrawForm = aSpriteClass.m_DrawForm
        m_Rect = aSpriteClass.m_Rect
        ' Marks the bitmaps as not owned so CleanBitmaps leaves them undisposed.
        m_bExternal = True

    End Sub

    'April 2013 - new method to set bg
    Public Sub SetBackground(ByVal aBgColor As Color)

        'Logical switch
        Me.m_bUseBgColor = True

        m_BgBrush.Color = aBgColor

    End Sub

    'April 2013 - new method to set border
    Public Sub SetBorder(ByVal aColor As Color, ByVal aPenSize As Integer)

        'Logical switch
        Me.m_bUseBorder = True

        ' The pen is Nothing after CleanUp, so it is rebuilt here.
        If Me.m_BorderPen Is Nothing Then
            Me.m_BorderPen = New Pen(aColor, aPenSize)
        Else
            Me.m_BorderPen.Color = aColor
            Me.m_BorderPen.Width = aPenSize
        End If

    End Sub

    Public Sub Setup(ByVal anX As Integer, ByVal anY As Integer, ByVal anW As Integer, ByVal anH As Integer)

        SetPos(anX, anY)
        SetDim(anW, anH)

    End Sub

    Public Sub SetPos(ByVal anX As Integer, ByVal anY As Integer)

        m_Rect.X = anX
        m_Rect.Y = anY

    End Sub

    Public Sub CenterRect(ByVal aRect As RectangleF)

        Me.CenterRect(Rectangle.Round(aRect))

    End Sub

    Public Sub CenterRect(ByVal aRect As Rectangle)

        CenterRectX(aRect)
        CenterRectY(aRect)

    End Sub

    Public Function CenterRectX(ByVal aRect As RectangleF) As Integer

        Return CenterRectX(Rectangle.Round(aRect))

    End Function

    Public Function CenterRectX(ByVal aRect As Rectangle) As Integer

        'Centers Sprite on X-Axis (in parent rect, but works with any rect)
        '(#31)
        Dim aOldX As Integer = m_Rect.X
        ' For example, rect X 100 W 400 and sprite W 100 give X = 100 + 200 - 50 = 250. The return
        ' value is the shift applied, here 250 minus the old X.
        m_Rect.X = aRect.X + aRect.Width * 0.5 - m_Rect.Width * 0.5
        Return CInt(m_Rect.X - aOldX)

    End Function

    Public Sub CenterRectY(ByVal aRect As RectangleF)

        Me.CenterRectY(Rectangle.Round(aRect))

    End Sub

    Public Sub CenterRectY(ByVal aRect As Rectangle)

        'Centers Sprite on Y-Axis (in parent rect, but works with any rect)
        '(#31)
        m_Rect.Y = aRect.Y + aRect.Height * 0.5 - m_Rect.Height * 0.5

    End Sub

    Public Sub SetAngle(ByVal anAngle As Single, ByVal aForm As Form, Optional ByVal offX As Single = 0, Optional ByVal offY As Single = 0)

        m_Angle = anAngle

        Dim aCentreX As Single = m_Rect.X + m_Rect.Width / 2.0F
        Dim aCentreY As Single = m_Rect.Y + m_Rect.Height / 2.0F

        ' Only positive offsets replace the centre; zero or negative keeps the sprite centre.
        If (offX > 0) Then aCentreX = offX

        If (offY > 0) Then aCentreY = offY

        ' Rotate about the origin first, then move to the centre (Append). Draw relies on this: it
        ' subtracts OffsetX/OffsetY from the rect before applying the matrix.
        m_AngleMatrix.Reset()
        m_AngleMatrix.Rotate(m_Angle)
        m_AngleMatrix.Translate(aCentreX, aCentreY, MatrixOrder.Append)


    End Sub

    Public Sub SetCircleSpeed(ByVal aXOrigin As Single, ByVal aYOrigin As Single, _
                              ByVal aXSpeed As Single, ByVal aYSpeed As Single, _
                              ByVal aRadius As Single, ByVal aStartRadian As Single)

        m_XOrigin = aXOrigin
        m_YOrigin = aYOrigin
        m_XCMov = aXSpeed
        m_YCMov = aYSpeed
        m_Radius = aRadius
        ' A start value of zero keeps the current m_Radian.
        If (aStartRadian) Then m_Radian = aStartRadian

        ' m_Radian holds degrees, converted here with PI/180. The sprite centre, not its corner,
        ' is placed on the circle: radius 50 at 0 degrees puts the centre 50 px right of the
        ' origin.
        m_Rect.X = m_XOrigin - m_Rect.Width / 2.0F + m_Radius * Math.Cos(m_Radian * Math.PI / 180)
        m_Rect.Y = m_YOrigin - m_Rect.Height / 2.0F + m_Radius * Math.Sin(m_Radian * Math.PI / 180)

    End Sub

    Public Sub UpdateCircleMovement(ByVal aRadianChange As Single)

        'Update current Radian
        m_Radian += aRadianChange
        ' Only upward wrap; negative changes let the value go below zero, which Cos/Sin still
        ' handle.
        If m_Radian > 360 Then m_Radian -= 360

        'Update point based on new Radian
        m_Rect.X = m_XOrigin - m_Rect.Width / 2.0F + m_Radius * Math.Cos(m_Radian * Math.PI / 180)
        m_Rect.Y = m_YOrigin - m_Rect.Height / 2.0F + m_Radius * Math.Sin(m_Radian * Math.PI / 180)

    End Sub

    Public Sub SetDim(ByVal anW As Integer, ByVal anH As Integer)

        m_Rect.Width = anW
        m_Rect.Height = anH

        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio

        'March 2013
        m_bUnscaled = False

    End Sub

    Public Sub SetRect(ByVal aRect As RectangleF)

        m_Rect = aRect

        'Oct 2013
        m_ImageRect = m_Rect
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio
        m_bUnscaled = False

    End Sub

    Public Sub SetHeight(ByVal anH As Integer, Optional ByVal aKeepRatio As Boolean = True)

        If Me.m_ImageColl.Count < 1 Then
            Exit Sub
        End If

        ' Frame 0's aspect ratio is used for every frame.
        Dim aSrcImage As Bitmap = Me.m_ImageColl(0)

        If aSrcImage Is Nothing Then
            Exit Sub
        End If

        m_Rect.Height = anH

        'Partial fix of #62: it does not correctly set the image scale ratios
        m_ImageRect.Height = m_Rect.Height * m_ImgHRatio

        If aKeepRatio Then
            ' For example, a 200x100 frame 0 with anH 50 gives width 200 * 50 / 100 = 100.
            m_Rect.Width = aSrcImage.Width * (anH / aSrcImage.Height)

            'Partial fix of #62: it does not correctly set the image scale ratios
            m_ImageRect.Width = m_Rect.Width * m_ImgWRatio

        End If

        'To avoid the repaint through DrawEx
        m_bUnscaled = False

    End Sub

    Public Sub SetWidth(ByVal anW As Integer, Optional ByVal aKeepRatio As Boolean = True)

        If m_ImageColl.Count < 1 Then
            Exit Sub
        End If

        Dim aSrcImage As Bitmap = m_ImageColl(0)

        If aSrcImage Is Nothing Then
            Exit Sub
        End If

        m_Rect.Width = anW

        'Partial fix of #62: it does not correctly set the image scale ratios
        m_ImageRect.Width = m_Rect.Width * m_ImgWRatio

        If aKeepRatio Then
            m_Rect.Height = aSrcImage.Height * (anW / aSrcImage.Width)
            m_ImageRect.Height = m_Rect.Height * m_ImgHRatio
        End If

        'To avoid the repaint through DrawEx
        m_bUnscaled = False

    End Sub

    Public Sub SetImageHeight(ByVal aPerc As Single)

        'Note: must be called after SetDim().
        'The image is resized to a percentage of the sprite height and centred in the sprite

        Dim aNewH As Single
        ' Needs m_OrigH non-zero. For example, sprite height 200, aPerc 50 and original 80x40 give
        ' image 200x100, centred with m_ImgY 50.
        aNewH = m_Rect.Height * aPerc / 100

        m_ImageRect.Width = aNewH / m_OrigH * m_OrigW
        m_ImageRect.Height = aNewH

        m_ImgX = (m_Rect.Width - m_ImageRect.Width) / 2
        m_ImgY = (m_Rect.Height - m_ImageRect.Height) / 2

    End Sub

    Public Sub SetImageWidth(ByVal aPerc As Single)

        Dim aNewW As Single
        aNewW = m_Rect.Width * aPerc / 100
        m_ImageRect.Width = aNewW
        m_ImageRect.Height = aNewW / m_OrigW * m_OrigH

        m_ImgX = (m_Rect.Width - m_ImageRect.Width) / 2
        m_ImgY = (m_Rect.Height - m_ImageRect.Height) / 2

    End Sub

    Public Function GetMiddleX() As Single
        Return m_Rect.X + (m_Rect.Width / 2)
    End Function

    Public Function GetMiddleY() As Single
        Return m_Rect.Y + (m_Rect.Height / 2)
    End Function

    Public Sub PlaceInRect(ByVal aRect As RectangleF, Optional ByVal aPlacement As Integer = 0, Optional ByVal aChangeSize As Boolean = True)

        If aChangeSize Then FitToRect(aRect)

        'v1.3.7 Added to take image alignment into consideration
        Dim aDeltaW As Integer = 0
        Dim aDeltaH As Integer = 0

        'v1.3.8 Added ENH 714
        Select Case aPlacement
            Case 0 'Center within rect (default option)
                ' Deltas are Integer, so halves are rounded by VB conversion. They go negative
                ' when the sprite is larger than the rect. Placement values outside 0 to 4 leave
                ' both deltas at 0, as TopLeft.
                aDeltaW = (aRect.Width - m_Rect.Width) / 2
                aDeltaH = (aRect.Height - m_Rect.Height) / 2
            Case 1 'TopLeft
                aDeltaW = 0
                aDeltaH = 0
            Case 2 'TopRight
                aDeltaW = aRect.Width - m_Rect.Width
                aDeltaH = 0
            Case 3 'BottomLeft
                aDeltaW = 0
                aDeltaH = aRect.Height - m_Rect.Height
            Case 4 'BottomRight
                aDeltaW = aRect.Width - m_Rect.Width
                aDeltaH = aRect.Height - m_Rect.Height
        End Select

        m_Rect.X = aRect.X + aDeltaW
        m_Rect.Y = aRect.Y + aDeltaH

        If aChangeSize Then
            m_ImageRect.Width = m_Rect.Width * m_ImgWRatio
            m_ImageRect.Height = m_Rect.Height * m_ImgHRatio
        End If

        'To avoid the repaint through DrawEx
        m_bUnscaled = False 'v1.4.4

    End Sub

    Public Sub FitToRect(ByVal aRect As RectangleF)

        'Starts from the original size, fits the height and then
        'decreases the height until the width fits too, keeping the original ratio

        m_Rect.Width = m_OrigW
        m_Rect.Height = m_OrigH
        SetHeight(aRect.Height) 'v1.5.7

        'If it is still too wide after applying ratio, decrease it
        While m_Rect.Width > aRect.Width And m_Rect.Width > 1
            SetHeight(m_Rect.Height - 1)
        End While

        'To avoid the repaint through DrawEx
        m_bUnscaled = False

    End Sub

    Public Function GetImage(Optional ByVal aFrameIndex As Integer = 0) As Bitmap

        If (aFrameIndex < 0) Or (aFrameIndex >= m_ImageColl.Count) Then Return Nothing

        Return m_ImageColl(aFrameIndex)

    End Function

    Public Function GetPixelColor(ByVal aX As Integer, ByVal aY As Integer) As Color

        'v1.4.0

        If m_ImageColl.Count < 1 Then
            Return Color.Empty
        End If

        If Not m_ImageColl(0) Is Nothing Then

            If aX < 0 Or aY < 0 Or aX >= m_ImageColl(0).Width Or aY >= m_ImageColl(0).Height Then
                Return Color.Empty
            End If

            Return m_ImageColl(0).GetPixel(aX, aY)

        End If

        Return Color.Empty

    End Function

    Public Function GetPixelTop() As Single

        'v1.4.0

        'Assumed only one image has been loaded

        If m_ImageColl.Count < 1 Then
            ' Returning Nothing from a Single gives 0, so 0 means no frame, or no opaque pixel
            ' found.
            Return Nothing
        End If

        If Not m_ImageColl(0) Is Nothing Then

            For i As Single = 1 To m_ImageColl(0).Height - 1

                'transparent pixels are skipped (#68)
                For j As Single = 1 To m_ImageColl(0).Width - 1
                    Dim aTestColor As Color = m_ImageColl(0).GetPixel(j, i)
                    If aTestColor.A > 0 Then
                        Return i
                    End If
                Next

            Next

        End If

    End Function

    Public Function GetPixelBottom() As Single

        'v1.4.0

        'Assumed only one image has been loaded

        If m_ImageColl.Count < 1 Then
            Return Nothing
        End If

        If Not m_ImageColl(0) Is Nothing Then

            For i As Single = m_ImageColl(0).Height - 1 To 1 Step -1

                'transparent pixels are skipped (#68)
                For j As Single = 1 To m_ImageColl(0).Width - 1
                    Dim aTestColor As Color = m_ImageColl(0).GetPixel(j, i)
                    If aTestColor.A > 0 Then
                        Return i
                    End If
                Next

            Next

        End If

    End Function

    'April 2012
    'May 2012: checks .visible too
    'March 2013: introduced 'hidden' parameter to ignore visibility if required
    Public Function IsUnder(ByVal aX As Integer, ByVal aY As Integer, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        Return Me.IsUnder(New Rectangle(aX, aY, 1, 1), aCheckHidden)

    End Function

    Public Function IsUnder(ByVal aRect As Rectangle, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        If Not m_bVisible And Not aCheckHidden Then Return False

        'v1.4.2
        If m_bIsPopupText Then m_bTextVisible = False

        '(#244)
        If (m_Angle <> 0) Then

            ' The point is turned back about the rotation centre, onto the unrotated m_Rect.
            Dim aAngleMatrix As New Matrix
            aAngleMatrix.RotateAt(-m_Angle, New PointF(m_AngleMatrix.OffsetX, m_AngleMatrix.OffsetY))
            Dim aPoints() As Point = {aRect.Location}
            aAngleMatrix.TransformPoints(aPoints)
            aRect.Location = aPoints(0)

        End If

        'If the sprite's rectangle crosses, then it is considered part of the sprite
        If m_Rect.IntersectsWith(aRect) Then
            'v1.4.2
            If m_bIsPopupText Then m_bTextVisible = True
            Return True
        End If

    End Function

    'March 2013: copy of "IsUnder" with text rects instead of graphic ones (#36)
    Public Function IsTextUnder(ByVal aX As Integer, ByVal aY As Integer, Optional ByVal aCheckHidden As Boolean = False) As Boolean

        If Not m_bVisible And Not aCheckHidden Then Return False

        ' Edges are inclusive here, unlike IntersectsWith in IsUnder.
        If (aX >= m_TextRect.X And aX <= m_TextRect.X + m_TextRect.Width) _
        AndAlso (aY >= m_TextRect.Y And aY <= m_TextRect.Y + m_TextRect.Height) _
        Then
            Return True
        End If

    End Function

    'June 2013
    Public Sub SetTextBackground(ByVal aBgColor As Color)

        'Logical switch
        Me.m_bUseTextBgColor = True

        m_TextBgBrush.Color = aBgColor

    End Sub

    'June 2013
    Public Sub SetTextBorder(ByVal aColor As Color, ByVal aPenSize As Integer)

        'Logical switch
        Me.m_bUseTextBorder = True

        If Me.m_TextBorderPen Is Nothing Then
            Me.m_TextBorderPen = New Pen(aColor, aPenSize)
        Else
            Me.m_TextBorderPen.Color = aColor
            Me.m_TextBorderPen.Width = aPenSize
        End If

    End Sub

    'June 2013
    Public Sub SetTextFont(ByRef aFont As Font)

        If aFont Is Nothing Then Exit Sub

        ' The caller's font is taken over: the sprite disposes it in CleanUp or on the next
        ' replacement.
        Me.ClearItem(m_TextFont)

        m_TextFont = aFont

    End Sub

    Public Sub SetTextFontSize(ByVal aSize As Single)

        m_TextFont = Me.GetTextFont()
        Dim aName As String = m_TextFont.Name
        Me.ClearItem(m_TextFont)
        ' Always bold and in pixels; any previous style is dropped.
        m_TextFont = New Font(aName, aSize, FontStyle.Bold, GraphicsUnit.Pixel)

    End Sub

    Public Function GetTextFontSize() As Integer

        m_TextFont = Me.GetTextFont()
        ' Size is converted to Integer, so fractional sizes are rounded.
        Return m_TextFont.Size

    End Function

    Public Sub SetTextColor(ByVal aColor As Color)

        Me.ClearItem(m_TextBrush)
        m_TextBrush = New SolidBrush(aColor)

    End Sub

    Public Sub SetTextStroke(ByVal aPen As Pen)

        Me.ClearItem(m_TextStrokePen)
        ' The pen is taken over and disposed by the sprite later.
        m_TextStrokePen = aPen
        m_bTextStroke = True

    End Sub

    Public Sub SetTextPattern(ByVal aPatternFile As String)

        Me.ClearItem(m_TextBrush)
        m_TextBrush = New TextureBrush(Image.FromFile(FilePath(aPatternFile)))
        ' Makes DrawString draw through a path so the texture brush fills the glyphs.
        m_bTextPattern = True

    End Sub

    Public Sub SetText(ByVal aText As String, Optional ByVal aSetTextRect As Boolean = True)

        m_TextFont = Me.GetTextFont()
        m_TextBrush = Me.GetTextBrush()
        m_StringFormat = Me.GetTextStringFormat()
        m_Text = aText

        'May 2016 - Set Pos and Size automatically (#1196)
        If aSetTextRect Then m_TextRect = m_Rect

        m_bTextVisible = True

    End Sub

    Public Sub SetText(ByVal aText As String, ByVal aRectangle As RectangleF, ByRef aForm As Form)

        'May 2016 (#1185)
        'The font size is decreased from the maximum size until the text fits the rect

        Dim aDC As Graphics = aForm.CreateGraphics
        Dim aFontSize As Integer
        Dim aTextSize As SizeF
        Dim aFontName As String = m_DefaultFontName
        m_Text = aText
        m_TextFont = Me.GetTextFont()

        m_TextBrush = Me.GetTextBrush()
        m_TextRect = aRectangle

        ' Sizes are tried from m_MaxFontSize down to 8 and the first that fits wins. If none fits,
        ' the 8 px font from the last step stays set. Each step creates and disposes a font.
        For aFontSize = m_MaxFontSize To 8 Step -1

            ' Clearing the font first makes SetTextFontSize rebuild it from the default font name,
            ' so the fitted font is always the default family in bold, whatever font was set
            ' before.
            Me.ClearItem(m_TextFont)
            'The only variation taking place is the font size
            Me.SetTextFontSize(aFontSize)
            aTextSize = aDC.MeasureString(m_Text, m_TextFont)

            If aTextSize.Width <= m_TextRect.Width And aTextSize.Height <= m_TextRect.Height Then
                Exit For
            End If

        Next

        m_StringFormat = Me.GetTextStringFormat()
        m_bTextVisible = True
        aDC.Dispose()

    End Sub

    Public Sub SetTextPos(ByVal aX As Single, ByVal aY As Single)

        m_TextRect.X = aX
        m_TextRect.Y = aY

    End Sub

    Public Sub SetTextAlignment(ByVal anHAlign As StringAlignment, ByVal anVAlign As StringAlignment)

        m_StringFormat = Me.GetTextStringFormat()
        m_StringFormat.Alignment = anHAlign
        m_StringFormat.LineAlignment = anVAlign

    End Sub

    Public Sub Draw(ByRef aGraphics As Graphics, Optional ByVal aDrawBgIfHidden As Boolean = False)

        'June 2012 - The background is repainted even if the image is hidden when aDrawBgIfHidden is set;
        'the image itself is only drawn if it is visible (#578)

        If Not m_bVisible And Not aDrawBgIfHidden Then Exit Sub

        If m_ImageColl.Count = 0 Then
            Exit Sub
        End If


        ' m_FrameIndex must be within the frame list here; CleanUp resets it to 0.
        Dim aBitmap As Bitmap = m_ImageColl(m_FrameIndex)


        If aBitmap Is Nothing Then
            Exit Sub
        End If

        Dim aRect As RectangleF = Me.m_Rect

        If (m_Angle <> 0) Then

            ' Under rotation the rect is shifted back by the matrix offset (the rotation centre),
            ' so the transform rotates it about that centre. For example, centre X 150 turns rect
            ' X 100 into -50, then the transform adds 150 back.
            aRect.X -= m_AngleMatrix.OffsetX
            aRect.Y -= m_AngleMatrix.OffsetY
            aGraphics.Transform = m_AngleMatrix

        End If

        'Create background
        If m_bUseBgColor Then
            If Not m_BgBrush Is Nothing Then
                aGraphics.FillRectangle(m_BgBrush, aRect)
            End If
        End If

        'Draw image
        If m_bVisible Then

            If aBitmap IsNot Nothing Then

                ' Unscaled drawing uses the bitmap's own size and ignores m_ImageRect, m_ImgX and
                ' m_ImgY.
                If m_bUnscaled Then

                    '#596
                    aGraphics.DrawImageUnscaled(aBitmap, CInt(aRect.X), CInt(aRect.Y))

                Else

                    aGraphics.DrawImage(aBitmap, aRect.X + m_ImgX, aRect.Y + m_ImgY, m_ImageRect.Width, m_ImageRect.Height)

                End If

            End If

        End If

        If m_bUseBorder Then
            If Not m_BorderPen Is Nothing Then
                aGraphics.DrawRectangle(m_BorderPen, Rectangle.Round(aRect))
            End If
        End If

        'June 2012 - Increase invalidation rectangle when moving object
        m_LastRect = m_Rect
        ' Inflated by 1 px so the next Invalidate also covers the border pen's outer edge.
        m_LastRect.Inflate(1, 1)

        ' The transform is reset only when one was applied, so a caller's transform is otherwise
        ' left alone.
        If ((m_Angle = 0)) = False Then
            aGraphics.ResetTransform()
        End If

    End Sub

    Public Sub DrawAt(ByRef aGraphics As Graphics, ByVal aRect As RectangleF)

        'Oct 2012 - Refs ENH 215 #219 #220 #426
        'Draws the sprite in another rect, keeping its own position

        Dim aOldRect As RectangleF = m_Rect
        Dim aOldImageRect As RectangleF = m_ImageRect

        ' Only the position and outer size change; the image keeps its current m_ImageRect size.
        m_Rect = aRect
        'm_ImageRect is not changed (#895)

        Me.Draw(aGraphics)
        ' The original rects are restored so DrawAt leaves no lasting change. m_LastRect does keep
        ' the value Draw set.
        m_Rect = aOldRect
        m_ImageRect = aOldImageRect

    End Sub

    Public Sub DrawAt(ByRef aGraphics As Graphics, ByVal aX As Single, ByVal aY As Single)

        'Draws the sprite at its own size with its top-left at (aX, aY), keeping its own position
        DrawAt(aGraphics, New RectangleF(aX, aY, m_Rect.Width, m_Rect.Height))

    End Sub

    Public Sub DrawString(ByRef aGraphics As Graphics, Optional ByVal aDrawBgIfHidden As Boolean = False)

        'May 2012 - non-visible text should be ignored
        If Not m_bTextVisible And Not aDrawBgIfHidden Then Exit Sub


        If m_Text.Length = 0 Then Exit Sub


        'Dec 2013 (#308)
        If m_TextBrush Is Nothing Then Exit Sub 'v1.4.5
        If m_TextFont Is Nothing Then Exit Sub 'v1.4.5
        If m_StringFormat Is Nothing Then Exit Sub 'v1.4.5

        'May 2014 - Create text background
        If Me.m_bUseTextBgColor = True Then
            aGraphics.FillRectangle(Me.m_TextBgBrush, Me.m_TextRect)
        End If

        If m_bTextVisible Then

            '(#645) Outlined or pattern-filled text is drawn as a path
            If m_bTextStroke Or m_bTextPattern Then

                Dim aPath As New GraphicsPath
                ' The path is anchored at the rect centre, so alignment is relative to that point
                ' and the text is neither wrapped nor clipped to the rect.
                Dim aPointF As New PointF(m_TextRect.X + m_TextRect.Width * 0.5, m_TextRect.Y + m_TextRect.Height * 0.5)

                aPath.AddString(m_Text, m_TextFont.FontFamily, m_TextFont.Style, m_TextFont.Size, aPointF, m_StringFormat)
                aGraphics.FillPath(m_TextBrush, aPath)

                If m_bTextStroke Then
                    aGraphics.DrawPath(m_TextStrokePen, aPath)
                End If

                aPath.Dispose()

            Else

                aGraphics.DrawString(m_Text, m_TextFont, m_TextBrush, m_TextRect, m_StringFormat)

            End If

        End If

        'March 2013 - Create text border
        If m_bUseTextBorder Then
            aGraphics.DrawRectangle(m_TextBorderPen, Rectangle.Round(m_TextRect))
        End If

    End Sub


    '====================================================================
    'Sound & speech (May 2014)

    'LoadSpeech() and LoadSound()
    'Load the corresponding sound file and return its length

    'PlaySpeech() and PlaySound()
    'Play the corresponding sound file, if the file has already been loaded via LoadSpeech() and LoadSound()

    Public Function LoadSpeech(ByVal aPath As String) As Long

        m_Speech = aPath
        Return LoadMedia(aPath, m_SpeechMedia)

    End Function

    Public Function LoadSound(ByVal aPath As String) As Long

        m_Sound = aPath
        Return LoadMedia(aPath, m_SoundMedia)

    End Function

    Public Function SpeechLen() As Long

        If m_SpeechMedia Is Nothing Then Return 0

        Return m_SpeechMedia.Length

    End Function

    Public Function SoundLen() As Long

        If m_SoundMedia Is Nothing Then Return 0

        Return m_SoundMedia.Length

    End Function

    Public Sub PlaySpeech()

        PlayMedia(m_SpeechMedia)

    End Sub

    Public Sub PlaySound()

        PlayMedia(m_SoundMedia)

    End Sub

    Private Function LoadMedia(ByVal aPath As String, ByRef aMedia As MMedia) As Long

        ' One media object per sprite and kind, reused for every later file.
        If aMedia Is Nothing Then aMedia = New MMedia

        aMedia.OpenMedia(aPath)
        Return aMedia.Length

    End Function

    Private Sub PlayMedia(ByRef aMedia As MMedia)

        If aMedia Is Nothing Then Exit Sub

        aMedia.PlayMedia(False, False)

    End Sub


    '====================================================================
    'Timer

    'Bug #27 and #42
    'v1.1.7

    Public Sub StartAnim(ByVal aFrameTimer As Integer, ByRef aDrawForm As Form)

        m_DrawForm = aDrawForm
        m_FrameTime = aFrameTimer
        m_bVisible = True

        ' The timer is created once and reused by later StartAnim calls.
        If m_Timer Is Nothing Then
            Me.CreateTimer()
        End If

        m_Timer.Start()

    End Sub

    Public Sub StopAnim(Optional ByVal aSetFirstFrame As Boolean = True)

        If Me.m_Timer IsNot Nothing Then m_Timer.Stop()

        If Not m_SpeechMedia Is Nothing Then
            m_SpeechMedia.StopMedia()
        End If

        If Not m_SoundMedia Is Nothing Then
            m_SoundMedia.StopMedia()
        End If

        If aSetFirstFrame And (Me.GetFrame <> 0) Then Me.SetFrame(0)

    End Sub

    Public Sub OnTimerEvent(ByVal sender As Object, ByVal e As System.EventArgs)

        'Nov 2016 (ENH 602)
        'Frame Time

        If Me.m_FrameTime > 0 Then Me.m_Timer.Interval = Me.m_FrameTime

        ' NextFrame returns False once the last frame has been passed, whether it wrapped or
        ' stayed on the last frame.
        If Not Me.NextFrame(Me.m_RestartAnim) Then

            'Stopped at last frame
            If Me.m_HideAfterAnim Then m_bVisible = False
            If Not Me.m_LoopAnim Then
                Me.m_Timer.Stop()
                ' Interval 1 makes the first tick after the next StartAnim fire at once; that tick
                ' then applies m_FrameTime.
                m_Timer.Interval = 1
            End If
        End If

        'Start playing sound (#603)
        If ((m_FrameIndex = 2) And (m_Speech <> "") And m_bUseSpeech) Then
            Me.PlaySpeech()
        End If

    End Sub

    Private Sub CreateTimer()

        Try
            m_Timer = New Timer
            ' Windows Forms Timer rejects an interval of 0.
            m_Timer.Interval = 1 'zero is not allowed
            AddHandler m_Timer.Tick, AddressOf OnTimerEvent
        Catch ex As Exception
        End Try

    End Sub

    Private Sub RemoveTimer()

        If m_Timer Is Nothing Then Exit Sub

        Try
            m_Timer.Stop()
            RemoveHandler m_Timer.Tick, AddressOf OnTimerEvent
            m_Timer = Nothing
        Catch ex As Exception
        End Try

    End Sub

    Public Sub SetFrameTime(ByVal aFrameTime As Long)

        ' Kept as the frame time too, since each tick sets the interval from it again.
        m_FrameTime = aFrameTime
        If aFrameTime > 0 Then
            m_Timer.Interval = aFrameTime
        Else
            m_Timer.Interval = 1
        End If

    End Sub


    '====================================================================
    'Changing frames (Oct 2012)
    'Refs #219

    Public Sub Invalidate()

        If m_DrawForm Is Nothing Then Exit Sub

        ' The union of the old and new rects is invalidated so moving erases the previous
        ' position.
        m_DrawForm.Invalidate(Rectangle.Union(Rectangle.Ceiling(Me.m_Rect), Rectangle.Ceiling(m_LastRect)))

        'Text area is invalidated too
        If Me.m_Text.Length > 0 Then
            m_DrawForm.Invalidate(Rectangle.Ceiling(Me.m_TextRect))
        End If

    End Sub

    Public Function GetNumFrames() As Integer

        Return Me.m_ImageColl.Count

    End Function

    Public Sub SetFrame(ByVal aFrame As Integer, Optional ByVal anInvalidate As Boolean = True)

        'Change image (frame 0 must always be base state)

        'Invalid arguments
        If aFrame < 0 Then Exit Sub
        If aFrame >= Me.GetNumFrames() Then Exit Sub
        ' Setting the current frame again does nothing and triggers no repaint.
        If aFrame = Me.m_FrameIndex Then Exit Sub 'Nov 2012 (ENH 604)

        'Set frame
        Me.m_FrameIndex = aFrame
        If anInvalidate Then Me.Invalidate()

    End Sub

    'Nov 2016 (ENH 602)
    Public Sub SetLastFrame(Optional ByVal anInvalidate As Boolean = True)

        m_FrameIndex = Me.m_ImageColl.Count - 1
        If anInvalidate Then Me.Invalidate()

    End Sub

    Public Function GetFrame() As Integer
        Return m_FrameIndex
    End Function

    'June 2015 - When last image is reached, restarting is optional (#480)
    Public Function NextFrame(Optional ByVal aRestart As Boolean = True, Optional ByVal anInvalidate As Boolean = True) As Boolean

        'Step to next frame (wrap around)
        Dim aRet As Boolean = True

        ' For example, with 3 frames at index 2: restarting goes to 0, otherwise the index stays
        ' at 2. Both cases return False.
        m_FrameIndex += 1
        If m_FrameIndex >= m_ImageColl.Count Then
            If aRestart Then
                m_FrameIndex = 0
            Else
                m_FrameIndex = m_ImageColl.Count - 1
            End If
            aRet = False
        End If

        If anInvalidate Then Me.Invalidate()

        Return aRet

    End Function

    Public Function PreviousFrame(Optional ByVal aRestart As Boolean = True, Optional ByVal anInvalidate As Boolean = True) As Boolean

        'Step to prev frame (wrap around)
        Dim aRet As Boolean = True

        m_FrameIndex -= 1
        If m_FrameIndex < 0 Then
            If aRestart Then
                m_FrameIndex = m_ImageColl.Count - 1
            Else
                m_FrameIndex = 0
            End If
            aRet = False
        End If

        If anInvalidate Then Me.Invalidate()

        Return aRet

    End Function

    Public Function IsLastFrame() As Boolean

        If m_FrameIndex = m_ImageColl.Count - 1 Then Return True
        Return False

    End Function


    '====================================================================
    'Fonts

    Public Function GetTextFont() As Font

        'Default font, used unless one is specifically set
        If m_TextFont Is Nothing Then
            ' Default caption font: 12 px bold.
            m_TextFont = New Font(m_DefaultFontName, m_DefaultFontSize, FontStyle.Bold, GraphicsUnit.Pixel)
        End If

        Return m_TextFont

    End Function

    Private Function GetTextBrush() As Brush

        If m_TextBrush Is Nothing Then
            m_TextBrush = New SolidBrush(System.Drawing.Color.Black)
        End If

        Return m_TextBrush

    End Function

    Private Function GetTextStringFormat() As StringFormat

        If m_StringFormat Is Nothing Then

            'Text is centred both horizontally and vertically

            m_StringFormat = New StringFormat
            m_StringFormat.Alignment = StringAlignment.Center 'Horizontal alignment
            m_StringFormat.LineAlignment = StringAlignment.Center 'Vertical alignment

        End If

        Return m_StringFormat

    End Function


End Class
