' Captures part of a form's client area into a bitmap and prints it as one page scaled to fit the
' paper. GetFormImage copies the screen pixels with GDI BitBlt and stores the result in
' m_PrintBitmap, which the PrintPage handler reads, so a capture must happen before the document
' prints. The public fields set the source rectangle, orientation, centering and how much of the
' page the image may use.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Public Class PrintFormClass
    ''' <summary>
    ''' GDI raster operation that copies source pixels to the destination unchanged.
    ''' </summary>
    Const SRCCOPY As Integer = &HCC0020
    Dim m_PrintBitmap As Bitmap
    Private WithEvents m_PrintDocument As New PrintDocument
    ''' <summary>
    ''' Source area in form client coordinates; GetFormImage fills it with the whole client
    ''' rectangle when empty, and PrintPage starts its fitting from this size.
    ''' </summary>
    Public m_DrawRect As System.Drawing.Rectangle
    Public m_IsLandscape As Boolean = True
    Public m_CenterW As Boolean = True
    Public m_CenterH As Boolean = True
    Public m_UsePaperWPerc As Integer = 95
    Public m_UsePaperHPerc As Integer = 95

    <DllImport("gdi32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function BitBlt(ByVal hdcDest As IntPtr, ByVal nXDest As Integer, ByVal nYDest As Integer, _
                                   ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As IntPtr, _
                                   ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal dwRop As Integer) As Boolean
    End Function

    Public Function GetFormImage(ByRef aForm As Form) As Bitmap
        Dim CreateImage As Bitmap
        Dim CreateGraphics As Graphics
        Dim hdcDest As System.IntPtr
        Dim hdcSrc As System.IntPtr
        Dim ScreenGraphics As System.Drawing.Graphics = aForm.CreateGraphics

        If m_DrawRect.IsEmpty Then m_DrawRect = aForm.ClientRectangle
        CreateImage = New Bitmap(m_DrawRect.Width, m_DrawRect.Height, ScreenGraphics)
        CreateGraphics = Graphics.FromImage(CreateImage)
        hdcDest = CreateGraphics.GetHdc()
        hdcSrc = ScreenGraphics.GetHdc()

        BitBlt(hdcDest, 0, 0, m_DrawRect.Width, m_DrawRect.Height, hdcSrc, m_DrawRect.X, m_DrawRect.Y, SRCCOPY)
        ' Both device contexts are released before their Graphics objects are disposed, since a
        ' Graphics object is locked while its HDC is out.
        ScreenGraphics.ReleaseHdc(hdcSrc)
        CreateGraphics.ReleaseHdc(hdcDest)
        ScreenGraphics.Dispose()
        CreateGraphics.Dispose()
        m_PrintBitmap = CreateImage
        GetFormImage = CreateImage
    End Function

    Public Sub m_PrintDocument_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles m_PrintDocument.QueryPageSettings
        e.PageSettings.Landscape = m_IsLandscape
    End Sub
    Public Sub m_PrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles m_PrintDocument.PrintPage
        Dim DrawRect As New System.Drawing.Rectangle
        Dim Aspect As Single
        Dim objHeight As Single
        Dim objWidth As Single
        Dim usePaperWidth As Single
        Dim usePaperHeight As Single

        DrawRect = m_DrawRect
        'ASPECTA RATA
        Aspect = m_PrintBitmap.Height / m_PrintBitmap.Width

        usePaperWidth = e.PageSettings.Bounds.Width * m_UsePaperWPerc / 100
        usePaperHeight = e.PageSettings.Bounds.Height * m_UsePaperHPerc / 100
        ' Shrinks the width one unit at a time and recomputes the height from the bitmap's ratio
        ' until both fit the allowed share of the page bounds. Example: a 1200x900 capture on a
        ' 1100x850 page at 95% allows 1045x807.5, so the loop stops at width 1045, height
        ' CInt(783.75)=784.
        Do While DrawRect.Width > usePaperWidth Or DrawRect.Height > usePaperHeight
            DrawRect.Width -= 1
            DrawRect.Height = CInt(DrawRect.Width * Aspect)
        Loop
        ' Size is limited by the full page bounds, but placement uses the margin box. Y starts at
        ' the top margin, and X keeps m_DrawRect.X unless centering is on. Centering splits the
        ' leftover margin space with integer division.
        DrawRect.Y = e.MarginBounds.Y
        If m_CenterW Then DrawRect.X = e.MarginBounds.X + (e.MarginBounds.Width - DrawRect.Width) \ 2
        If m_CenterH Then DrawRect.Y = e.MarginBounds.Y + (e.MarginBounds.Height - DrawRect.Height) \ 2
        e.Graphics.DrawImage(m_PrintBitmap, DrawRect)
        e.Graphics.DrawRectangle(System.Drawing.Pens.Black, DrawRect)
        e.HasMorePages = False
    End Sub

End Class
