''' <summary>
''' Holds a picture crossword as a row-major array of CrossGridData cells, where cell index = row *
''' gCols + column, and draws it with GDI+. CreateCrossword (through InitCross) sets the column and
''' row counts and allocates the cells, ChangeSize fits a square cell size into an available area,
''' and SetPos turns that into a pixel rectangle per cell. Load fills cells that already exist from
''' a line-per-field text file, so it needs CreateCrossword first; Save writes the same layout back.
''' Two shared indexes drive play and editing: gHeadIndex is the image cell that heads the current
''' word and gGridIndex is the current cell, advanced by NextWordIndex and NextLetterIndex and read
''' by the drawing and deleting methods. DrawCrossword paints the board in layers, DrawCurrentWord
''' previews a word being placed and marks conflicting cells, and DrawErrors outlines those cells
''' afterwards.
''' </summary>
Public Class Crossword

    Public gX As Long = 0
    Public gY As Long = 0
    Public gWidth As Long
    Public gHeight As Long
    Public gCols As Long
    Public gRows As Long
    ''' <summary>
    ''' Side of one square cell in pixels, computed by ChangeSize and copied into every cell by
    ''' SetPos.
    ''' </summary>
    Public gSize As Long
    Public gSizeStr As String = "large"
    Public gCrossFiles As New Collection
    Public gRndWordIndexes As New Collection
    Public gUsedWordIndexes As New Collection

    Public gCrossPath As String
    Public gInfoStr As String

    Public gFrameSize As Integer = 10
    Public gUseFrame As Boolean = True

    Public gUseFramePattern As Boolean = True

    ''' <summary>
    ''' Padding in pixels between the board's outer edge (or the frame) and the cells, applied on
    ''' every side.
    ''' </summary>
    Public gPadW As Integer = 5

    Public gTurnRightImage As New PictureBox
    Public gTurnDownImage As New PictureBox
    Public gGoRightImage As New PictureBox
    Public gGoDownImage As New PictureBox
    Public gEditRightImage As New PictureBox
    Public gEditDownImage As New PictureBox

    ''' <summary>
    ''' Row-major cells: with 9 columns, index 10 is row 1, column 1. Image cells act as word heads,
    ''' and letter cells link to up to two heads through headId(0) and headId(1), so a crossing
    ''' letter can belong to two words.
    ''' </summary>
    Public gCrossGrid() As CrossGridData
    ''' <summary>
    ''' Current cell, or -1; DrawCrossword resets it to -1 when it lies beyond the array, for
    ''' instance after a smaller grid was created.
    ''' </summary>
    Public gGridIndex As Long
    ''' <summary>
    ''' Index of the image cell heading the current word, or -1 when no word is active;
    ''' NextLetterIndex, DeleteWord and DrawSelected all key on it.
    ''' </summary>
    Public gHeadIndex As Long
    Public gWordHDir As Boolean 'Direction of word true= -> false landing down
    ''' <summary>
    ''' Set by DrawCurrentWord: True only if no cell of the previewed placement conflicted; gInfoStr
    ''' then holds the matching status message.
    ''' </summary>
    Public gWordPosOK As Boolean
    'Graphic properties and methods
    Public gDrawAll As Boolean
    Public gShowGridIndex As Boolean
    Public gBackColor As Color = Color.White
    Public gGridColor As Color = Color.White
    Public gFrameColor As Color = Color.Green
    Public gFramePic As PictureBox = Nothing

    Public m_IsVisible As Boolean = True
    ''' <summary>
    ''' Set only by InitCross; until then most methods return early because the cell array and
    ''' counts are not ready.
    ''' </summary>
    Private m_InitDone As Boolean = False
    Private m_MaxFontSize As Integer
    Private m_DrawPen As New Pen(Color.White, 1)
    Private m_SelPen As New Pen(Color.FromArgb(15, 164, 242), 3)
    Private m_DrawBrush As New SolidBrush(Color.Black)
    Private m_SelBrush As New SolidBrush(Color.FromArgb(219, 248, 205))
    Private m_DrawFormat As New StringFormat
    Private m_Font As Font
    ''' <summary>
    ''' Reused for every cell during drawing: ChangeSize sets its size once and each draw loop only
    ''' moves its X and Y.
    ''' </summary>
    Private m_DrawRectF As New RectangleF
    Private m_DrawRect As New Rectangle

    ''' <summary>
    ''' Lets each cell release its own resources while keeping the array itself, so Load can refill
    ''' the same cells.
    ''' </summary>
    Public Sub CleanGrid()
        If gCrossGrid Is Nothing Then Exit Sub
        Dim lIndex As Integer
        For lIndex = 0 To UBound(gCrossGrid)
            gCrossGrid(lIndex).CleanUp()
        Next
    End Sub

    ''' <summary>
    ''' Disposes the icon pictures, pens, brushes and format that the drawing methods use, so call
    ''' it only once the board will no longer be drawn.
    ''' </summary>
    Public Sub CleanUp()
        'delete existing sections and the array
        CleanGrid()
        'dispose pictures
        gTurnRightImage.Dispose()
        gTurnDownImage.Dispose()
        gGoRightImage.Dispose()
        gGoDownImage.Dispose()
        gEditRightImage.Dispose()
        gEditDownImage.Dispose()
        'dispose objects
        m_DrawPen.Dispose()
        m_SelPen.Dispose()
        m_DrawBrush.Dispose()
        m_SelBrush.Dispose()
        m_DrawFormat.Dispose()
        'clear colections
        gCrossFiles.Clear()
        gRndWordIndexes.Clear()
        gUsedWordIndexes.Clear()
    End Sub
    ''' <summary>
    ''' Sets text to be centred in both directions inside a cell and loads the six marker icons
    ''' drawn by DrawCrossData and DrawSelected.
    ''' </summary>
    Public Sub New()
        Dim aPath As String

        m_DrawFormat.Alignment = StringAlignment.Center
        m_DrawFormat.LineAlignment = StringAlignment.Center
        m_MaxFontSize = 0

        aPath = AppPath() & "gfx\" & "crossword\"
        gTurnRightImage.Load(FilePath(aPath & "turnright.png"))
        gTurnDownImage.Load(FilePath(aPath & "turndown.png"))
        gGoRightImage.Load(FilePath(aPath & "goright.png"))
        gGoDownImage.Load(FilePath(aPath & "godown.png"))
        gEditRightImage.Load(FilePath(aPath & "editright.png"))
        gEditDownImage.Load(FilePath(aPath & "editdown.png"))

    End Sub
    ''' <summary>
    ''' Picks the grid dimensions from the size name: "small" gives 13 by 10, "medium" 11 by 8, and
    ''' any other value, including an unknown name, becomes "large" with 9 by 6. The name also
    ''' selects the data folder kept in gCrossPath.
    ''' </summary>
    Public Sub InitCross(ByVal aCrossType As String)

        If aCrossType = "small" Then
            gCols = 13
            gRows = 10
        ElseIf aCrossType = "medium" Then
            gCols = 11
            gRows = 8
        Else
            gCols = 9
            gRows = 6
            aCrossType = "large"
        End If
        gSizeStr = aCrossType

        gCrossPath = g_DataPath & "crosswords\" & g_Lang & "\" & gSizeStr & "\"

        gGridIndex = -1
        gHeadIndex = -1
        m_MaxFontSize = 0
        'Default for direction is ->
        gWordHDir = True
        ' Leaves a single-element array; CreateCrossword replaces it with the full grid, and Save
        ' treats a one-element grid as nothing to save.
        ReDim gCrossGrid(0)
        m_InitDone = True
    End Sub

    ''' <summary>
    ''' Builds an empty grid of gCols * gRows fresh cells and then sizes and places them, so it is
    ''' the call that makes the board drawable and loadable.
    ''' </summary>
    Public Sub CreateCrossword(ByVal aMaxW As Long, ByVal aMaxH As Long, ByVal aCrossType As String)

        InitCross(aCrossType)
        ReDim gCrossGrid(gCols * gRows - 1)
        Dim lIndex As Long
        For lIndex = 0 To UBound(gCrossGrid)
            gCrossGrid(lIndex) = New CrossGridData
        Next
        ChangeSize(aMaxW, aMaxH)

    End Sub
    ''' <summary>
    ''' Finds the largest whole cell size for which every column and row fits inside the given area
    ''' after the padding and the optional frame are removed. Example: 500 by 400 with padding 5 and
    ''' frame 10 leaves 470 by 370; for a 9 by 6 grid the larger ratio 61.7 rounds to 62, and the
    ''' loop steps down to 52, the first value where 52 * 9 = 468 &lt;= 470, which gives a board of
    ''' 498 by 342.
    ''' </summary>
    Public Sub ChangeSize(ByVal aMaxW As Long, ByVal aMaxH As Long)

        If m_InitDone = False Then Exit Sub

        aMaxW = aMaxW - gPadW * 2
        aMaxH = aMaxH - gPadW * 2

        If gUseFrame = True Then
            aMaxW = aMaxW - gFrameSize * 2
            aMaxH = aMaxH - gFrameSize * 2
        End If

        ' Starts from the larger of the two ratios and relies on the loop below to shrink it until
        ' both directions fit.
        If (aMaxW / gCols > aMaxH / gRows) Then
            gSize = aMaxW / gCols
        Else
            gSize = aMaxH / gRows
        End If

        Do While ((gSize * gCols > aMaxW) Or (gSize * gRows > aMaxH))
            gSize = gSize - 1
        Loop

        gWidth = gSize * gCols + gPadW * 2
        gHeight = gSize * gRows + gPadW * 2

        If gUseFrame = True Then
            gWidth = gWidth + gFrameSize * 2
            gHeight = gHeight + gFrameSize * 2
        End If
        SetPos(gX, gY)

        m_DrawRectF.Width = gSize
        m_DrawRectF.Height = gSize
        ' Cleared so that DrawCrossData measures a new font for the new cell size on its next
        ' call.
        m_Font = Nothing
    End Sub
    ''' <summary>
    ''' Places the board's top-left corner and lays the cells out left to right and top to bottom
    ''' from it, starting a new row after every gCols cells.
    ''' </summary>
    Public Sub SetPos(ByVal anX As Integer, ByVal anY As Integer)

        'Set the Top left corner for the Crosswordboard
        gX = anX
        gY = anY

        Dim i As Long, lCounter As Double
        Dim aX As Double = gX + gPadW
        Dim aY As Double = gY + gPadW
        If gUseFrame = True Then
            aX = aX + gFrameSize
            aY = aY + gFrameSize
        End If
        Dim lX As Double = aX
        Dim lY As Double = aY
        lCounter = 0

        For i = 0 To UBound(gCrossGrid)
            gCrossGrid(i).X = lX
            gCrossGrid(i).Y = lY
            gCrossGrid(i).w = gSize
            gCrossGrid(i).h = gSize
            ' Marks cells in the first column; DrawCurrentWord uses this flag to detect a word
            ' that ran past the right edge into the next row. It is only ever set to True here.
            If lX = aX Then
                gCrossGrid(i).isRowStart = True
            End If
            lX = lX + gCrossGrid(i).w
            lCounter = lCounter + 1
            If lCounter = gCols Then
                lCounter = 0
                lX = aX
                lY = lY + gCrossGrid(i).h
            End If
        Next
    End Sub
    ''' <summary>
    ''' Fills the already allocated cells in order from a file written by Save. Records beyond the
    ''' array size are ignored, and cells past the end of the file keep their cleaned-up state.
    ''' </summary>
    Public Sub Load(ByVal aPath As String)
        If gCrossGrid Is Nothing Then Exit Sub

        Dim i As Long

        CleanGrid()

        Dim aStreamReader As New System.IO.StreamReader(aPath, System.Text.Encoding.UTF8)
        ' Closed in Finally, so a short or bad file that throws does not leave the file open.
        Try
            ' Skips the background colour line that Save writes first; the background colour is
            ' not restored from it.
            aStreamReader.ReadLine()

            i = 0

            Do Until aStreamReader.EndOfStream()
                If i > UBound(gCrossGrid) Then
                    Exit Do
                End If

                ' The word and the letter are upper-cased on load, so the letter comparisons in
                ' DrawCurrentWord see stored letters in upper case.
                gCrossGrid(i).word = aStreamReader.ReadLine().ToUpper
                gCrossGrid(i).wordSound = aStreamReader.ReadLine
                gCrossGrid(i).type = aStreamReader.ReadLine
                gCrossGrid(i).imageStr = aStreamReader.ReadLine
                gCrossGrid(i).letter = aStreamReader.ReadLine().ToUpper
                gCrossGrid(i).headId(0) = aStreamReader.ReadLine
                gCrossGrid(i).headId(1) = aStreamReader.ReadLine
                gCrossGrid(i).letterIndex(0) = aStreamReader.ReadLine()
                gCrossGrid(i).letterIndex(1) = aStreamReader.ReadLine()
                gCrossGrid(i).LetterSound(0) = aStreamReader.ReadLine
                gCrossGrid(i).LetterSound(1) = aStreamReader.ReadLine

                gCrossGrid(i).isTurnRight = aStreamReader.ReadLine
                gCrossGrid(i).isTurnDown = aStreamReader.ReadLine
                gCrossGrid(i).isBlockRightImg = aStreamReader.ReadLine
                gCrossGrid(i).isBlockDownImg = aStreamReader.ReadLine
                gCrossGrid(i).isGoRightImg = aStreamReader.ReadLine
                gCrossGrid(i).isGoDownImg = aStreamReader.ReadLine
                ' The saved background colour is not applied; every loaded cell starts white.
                gCrossGrid(i).bgColor = Color.White

                ' Consumes the record's last line, the saved background colour, so that the next
                ' iteration starts on the next cell's word line.
                Dim aValue As String = aStreamReader.ReadLine

                ' Cells with an image name get a bitmap from the image folder, and only that
                ' branch also loads an animation. If the file is not found, a fallback bitmap from
                ' the application's graphics folder is used.
                If gCrossGrid(i).imageStr <> "" Then
                    Dim aPath1 As String = g_ImagePath & gCrossGrid(i).imageStr
                    Dim aPath2 As String = g_ImagePath & gCrossGrid(i).imageStr
                    If System.IO.File.Exists(aPath1) Then
                        gCrossGrid(i).m_Image = New Bitmap(FilePath(aPath1))
                        gCrossGrid(i).LoadAnimation(gCrossGrid(i).imageStr)


                    ElseIf System.IO.File.Exists(aPath2) Then
                        gCrossGrid(i).m_Image = New Bitmap(FilePath(aPath2))
                    Else
                        gCrossGrid(i).m_Image = New Bitmap(FilePath(AppPath() & "gfx\crossword\missing.bmp"))
                    End If
                End If

                i = i + 1
            Loop
        Finally
            aStreamReader.Close()
            aStreamReader.Dispose()
            aStreamReader = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes the background colour, then 18 lines per cell in the order that Load reads them back.
    ''' It does nothing before initialisation or while the grid holds only the single placeholder
    ''' cell.
    ''' </summary>
    Public Sub Save(ByVal aFilename As String)

        If m_InitDone = False Then Exit Sub
        If UBound(gCrossGrid) = 0 Then Exit Sub

        Dim i As Long = 0

        Dim aStreamWrite As New System.IO.StreamWriter(aFilename, False, System.Text.Encoding.UTF8)

        aStreamWrite.WriteLine(gBackColor.ToArgb)

        For i = 0 To UBound(gCrossGrid)

            aStreamWrite.WriteLine(gCrossGrid(i).word)
            aStreamWrite.WriteLine(gCrossGrid(i).wordSound)
            aStreamWrite.WriteLine(gCrossGrid(i).type)
            aStreamWrite.WriteLine(gCrossGrid(i).imageStr)
            aStreamWrite.WriteLine(gCrossGrid(i).letter)
            aStreamWrite.WriteLine(gCrossGrid(i).headId(0))
            aStreamWrite.WriteLine(gCrossGrid(i).headId(1))
            aStreamWrite.WriteLine(gCrossGrid(i).letterIndex(0))
            aStreamWrite.WriteLine(gCrossGrid(i).letterIndex(1))
            aStreamWrite.WriteLine(gCrossGrid(i).LetterSound(0))
            aStreamWrite.WriteLine(gCrossGrid(i).LetterSound(1))
            aStreamWrite.WriteLine(gCrossGrid(i).isTurnRight)
            aStreamWrite.WriteLine(gCrossGrid(i).isTurnDown)
            aStreamWrite.WriteLine(gCrossGrid(i).isBlockRightImg)
            aStreamWrite.WriteLine(gCrossGrid(i).isBlockDownImg)
            aStreamWrite.WriteLine(gCrossGrid(i).isGoRightImg)
            aStreamWrite.WriteLine(gCrossGrid(i).isGoDownImg)
            aStreamWrite.WriteLine(gCrossGrid(i).bgColor.ToArgb)
        Next
        aStreamWrite.Close()
        aStreamWrite.Dispose()
        aStreamWrite = Nothing

    End Sub

    ''' <summary>
    ''' Hit-tests a point against the cell rectangles in index order and returns the first match, or
    ''' -1. Edges are inclusive, so a point on a border shared by two cells belongs to the lower
    ''' index.
    ''' </summary>
    Public Function GetCrossIndex(ByVal X As Single, ByVal Y As Single) As Long

        Dim lIndex As Long = -1

        If m_InitDone = False Then Return lIndex

        Dim i As Long
        For i = 0 To UBound(gCrossGrid)
            If ((X >= gCrossGrid(i).X And X <= gCrossGrid(i).X + gCrossGrid(i).w) And _
                (Y >= gCrossGrid(i).Y And Y <= gCrossGrid(i).Y + gCrossGrid(i).h)) Then
                lIndex = i
                Exit For
            End If
        Next i

        Return lIndex

    End Function

    ''' <summary>
    ''' Chooses the next word to work on and sets gHeadIndex and gGridIndex to it as a side effect;
    ''' both end at -1 when no image head has an unrevealed letter left. The first pass prefers
    ''' heads whose next letter lies less than gCols cells past the head. With 9 columns, a head at
    ''' 10 with its next letter at 11 qualifies (11 &lt; 19), while one whose next letter is at 19
    ''' only qualifies in the second pass, which accepts any head.
    ''' </summary>
    Public Function NextWordIndex() As Long
        Dim lIndex As Long
        Dim lRtn As Long = -1
        gGridIndex = -1
        gHeadIndex = -1
        For lIndex = 0 To UBound(gCrossGrid)
            If gCrossGrid(lIndex).type = "image" Then
                gHeadIndex = lIndex
                gGridIndex = lIndex
                gGridIndex = NextLetterIndex()
                If gGridIndex >= 0 And gGridIndex < gHeadIndex + gCols Then
                    lRtn = gGridIndex
                    Return lRtn
                End If
            End If
        Next

        If lRtn = -1 Then
            For lIndex = 0 To UBound(gCrossGrid)
                If gCrossGrid(lIndex).type = "image" Then
                    gHeadIndex = lIndex
                    gGridIndex = lIndex
                    gGridIndex = NextLetterIndex()
                    If gGridIndex >= 0 Then
                        lRtn = gGridIndex
                        Return lRtn
                    End If
                End If
            Next
        End If
        gGridIndex = -1
        gHeadIndex = -1

        Return lRtn
    End Function
    ''' <summary>
    ''' Searches the grid circularly, starting just after gGridIndex, for a letter cell of the
    ''' current head whose data is not yet visible. The search covers at most one full lap and
    ''' follows index order, not the word's path. A hit also becomes the new gGridIndex; otherwise
    ''' the result is -1 and gGridIndex is unchanged.
    ''' </summary>
    Public Function NextLetterIndex() As Long
        Dim lIndex As Long = 0
        Dim lCount As Long = 0
        Dim lNextIndex As Integer = -1
        If gHeadIndex <> -1 Then
            lIndex = gGridIndex + 1
            For lCount = 0 To UBound(gCrossGrid)
                ' The bounds test comes first and is joined with AndAlso, so the array is not
                ' indexed when lIndex has run past the end.
                If ((lIndex <= UBound(gCrossGrid) AndAlso (gCrossGrid(lIndex).headId(0) = gHeadIndex Or gCrossGrid(lIndex).headId(1) = gHeadIndex)) _
                 AndAlso (gCrossGrid(lIndex).type = "letter" And (gCrossGrid(lIndex).isDataVisible = False))) Then
                    lNextIndex = lIndex
                    Exit For
                End If
                lIndex = lIndex + 1
                ' Wraps to the first cell, so a word whose letters lie before the current cell is
                ' still found.
                If lIndex > UBound(gCrossGrid) Then
                    lIndex = 0
                End If
            Next
            If lNextIndex >= 0 Then
                gGridIndex = lNextIndex
            End If
            Return lNextIndex
        End If
    End Function

    ''' <summary>
    ''' Before initialisation the function exits without assigning, so it returns 0.
    ''' </summary>
    Public Function Left() As Integer
        If m_InitDone = False Then Exit Function
        Left = gX
    End Function
    Public Function Top() As Integer
        If m_InitDone = False Then Exit Function
        Top = gY
    End Function
    ''' <summary>
    ''' Returns an empty string for any index outside the grid, so callers can pass -1 from
    ''' GetCrossIndex directly.
    ''' </summary>
    Public Function [Type](ByVal aGridIndex As Integer) As String
        If ((aGridIndex >= 0) And (aGridIndex <= UBound(gCrossGrid))) Then
            [Type] = gCrossGrid(aGridIndex).type
        Else
            [Type] = ""
        End If
    End Function
    ''' <summary>
    ''' Unlinks every cell from the current word. A cell that also belongs to a crossing word keeps
    ''' its letter and type and loses only this word's slot. Example: a cell with headId (4, 12)
    ''' loses slot 1 when head 12 is deleted, and its letter stays for word 4.
    ''' </summary>
    Public Sub DeleteWord()

        If m_InitDone = False Then Exit Sub

        If gHeadIndex = -1 Then Exit Sub

        Dim lIndex As Integer
        Dim lOnlyThisWord As Boolean
        Dim lCol As Integer

        For lIndex = 0 To UBound(gCrossGrid)

            lOnlyThisWord = False
            lCol = -1
            ' lCol records which of the two slots points at this word; lOnlyThisWord is set when
            ' the other slot is free, meaning nothing else uses the cell.
            If gCrossGrid(lIndex).headId(0) = gHeadIndex Then
                lCol = 0
                If gCrossGrid(lIndex).headId(1) = -1 Then
                    lOnlyThisWord = True
                End If
            End If
            If gCrossGrid(lIndex).headId(1) = gHeadIndex Then
                lCol = 1
                If gCrossGrid(lIndex).headId(0) = -1 Then
                    lOnlyThisWord = True
                End If
            End If

            If lCol <> -1 Then
                If lOnlyThisWord = True Then
                    gCrossGrid(lIndex).type = ""
                    gCrossGrid(lIndex).letter = ""
                    gCrossGrid(lIndex).imageStr = ""
                End If
                gCrossGrid(lIndex).headId(lCol) = -1
                gCrossGrid(lIndex).letterIndex(lCol) = -1
            End If
        Next lIndex

        gHeadIndex = -1
    End Sub
    ''' <summary>
    ''' Clears the turn and go markers and the background colour of the current cell only; the block
    ''' flags are left as they are.
    ''' </summary>
    Public Sub DeleteExtras()

        If m_InitDone = False Then Exit Sub

        If (gGridIndex < 0) Or (gGridIndex > UBound(gCrossGrid)) Then Exit Sub
        gCrossGrid(gGridIndex).isTurnDown = False
        gCrossGrid(gGridIndex).isTurnRight = False
        gCrossGrid(gGridIndex).isGoDownImg = False
        gCrossGrid(gGridIndex).isGoRightImg = False
        gCrossGrid(gGridIndex).bgColor = Color.White
        gHeadIndex = -1
    End Sub

    ''' <summary>
    ''' The selection outline is twice the normal pen width, and the red block bars in DrawCrossData
    ''' are also sized from this pen, so they scale with it.
    ''' </summary>
    Public Sub SetDrawWidth(ByVal aWidth As Integer)
        m_DrawPen.Width = aWidth
        m_SelPen.Width = aWidth * 2
    End Sub

    Public Sub SetFramePic(ByRef aFramePic As PictureBox)
        gFramePic = aFramePic
    End Sub
    ''' <summary>
    ''' Paints in a fixed order so that later layers sit on top: frame and background, then cell
    ''' fills and contents, then grid lines, then the current word's outline and the edit arrow.
    ''' </summary>
    Public Sub DrawCrossword(ByRef aFormGraphics As Graphics, ByVal anIsEdit As Boolean)
        If m_InitDone = False Then Exit Sub
        If m_IsVisible = False Then Exit Sub

        Dim lBg As New SolidBrush(gBackColor)

        If gUseFrame = True Then

            'Draw Frame
            DrawFrame(aFormGraphics)

            ' Inset by one pixel more than the frame on each side, so the inner black border drawn
            ' by DrawFrame stays visible.
            aFormGraphics.FillRectangle(lBg, gX + gFrameSize + 1, gY + gFrameSize + 1, gWidth - (gFrameSize + 1) * 2, gHeight - (gFrameSize + 1) * 2)

        End If

        ' Only the upper bound is checked here; -1 is the normal "none" value and is handled by
        ' the drawing methods.
        If (gGridIndex > UBound(gCrossGrid)) Then gGridIndex = -1
        If (gHeadIndex > UBound(gCrossGrid)) Then gHeadIndex = -1

        'Draw Crossword
        DrawCrossData(aFormGraphics, anIsEdit)

        'Draw squares
        DrawSquares(aFormGraphics, anIsEdit)

        'Draw seleted ones if headIndex is set
        DrawSelected(aFormGraphics, anIsEdit)

        lBg.Dispose()
        lBg = Nothing
    End Sub
    ''' <summary>
    ''' Fills the whole board area with the frame picture, or with the frame colour when no picture
    ''' is set or the pattern is off, then outlines both the inner edge and the outer edge in black.
    ''' </summary>
    Private Sub DrawFrame(ByRef aGraphics As Graphics)
        Dim lRect1 As New Rectangle(gX + gFrameSize, gY + gFrameSize, gWidth - gFrameSize * 2 - 1, gHeight - gFrameSize * 2 - 1)
        Dim lRect2 As New Rectangle(gX, gY, gWidth, gHeight)

        If (gUseFramePattern = True And gFramePic Is Nothing = False) Then
            aGraphics.DrawImage(gFramePic.Image, lRect2)
        Else
            aGraphics.FillRectangle(New SolidBrush(gFrameColor), lRect2)
        End If
        aGraphics.DrawRectangle(Pens.Black, lRect1)
        aGraphics.DrawRectangle(Pens.Black, lRect2)
    End Sub

    ''' <summary>
    ''' Draws each cell's layers in order: the grid colour for letter and hidden-image cells, the
    ''' highlight for the current and selected cells, then the cell's own colour, red block bars,
    ''' turn arrows, the image, go arrows and the letter. A later layer covers an earlier one.
    ''' </summary>
    Private Sub DrawCrossData(ByRef aGraphics As Graphics, ByVal AnIsEdit As Boolean)
        If m_Font Is Nothing Then
            ' The font is measured only when missing, once after each ChangeSize. If nothing fits,
            ' it stays Nothing, letters are skipped and the measurement is retried on the next
            ' draw.
            SetLargestFont(aGraphics, m_Font, gSize)
        End If
        Dim lBrush As New SolidBrush(gGridColor)
        Dim lIndex As Long
        Dim X As Long
        Dim Y As Long
        For lIndex = 0 To UBound(gCrossGrid)

            X = gCrossGrid(lIndex).X
            Y = gCrossGrid(lIndex).Y

            m_DrawRectF.X = gCrossGrid(lIndex).X
            m_DrawRectF.Y = gCrossGrid(lIndex).Y

            lBrush.Color = gGridColor
            If ((gCrossGrid(lIndex).type = "letter") Or (gCrossGrid(lIndex).isHiddenImage = True)) Then
                aGraphics.FillRectangle(lBrush, m_DrawRectF)
            End If

            If (lIndex = gGridIndex) Then
                aGraphics.FillRectangle(m_SelBrush, m_DrawRectF)
            End If
            If ((AnIsEdit = True) AndAlso (gCrossGrid(lIndex).isSelected = True)) Then
                aGraphics.FillRectangle(m_SelBrush, m_DrawRectF)
            End If

            ' The current cell is excluded so that its highlight is not painted over by the cell's
            ' own colour.
            If ((gCrossGrid(lIndex).isDataVisible = True) And (lIndex <> gGridIndex)) Then
                lBrush.Color = gCrossGrid(lIndex).bgColor
                aGraphics.FillRectangle(lBrush, m_DrawRectF)
            End If
            If gCrossGrid(lIndex).isBlockRightImg = True Then
                lBrush.Color = Color.Red
                ' A red bar along the right edge, twice the pen width wide (2 pixels with the
                ' default pen of 1).
                aGraphics.FillRectangle(lBrush, m_DrawRectF.X + m_DrawRectF.Width - (m_DrawPen.Width * 2), m_DrawRectF.Y, m_DrawPen.Width * 2, m_DrawRectF.Height)
            End If
            If gCrossGrid(lIndex).isBlockDownImg = True Then
                lBrush.Color = Color.Red
                aGraphics.FillRectangle(lBrush, m_DrawRectF.X, m_DrawRectF.Y + m_DrawRectF.Height - (m_DrawPen.Width * 2), m_DrawRectF.Width, m_DrawPen.Width * 2)
            End If

            If gCrossGrid(lIndex).isTurnRight = True Then
                aGraphics.DrawImage(gTurnRightImage.Image, m_DrawRectF)
            End If
            If gCrossGrid(lIndex).isTurnDown = True Then
                aGraphics.DrawImage(gTurnDownImage.Image, m_DrawRectF)
            End If

            ' Clears the cell to white before drawing the picture, so the highlight and colour
            ' fills underneath do not show through transparent parts.
            If (gCrossGrid(lIndex).type = "image") AndAlso gCrossGrid(lIndex).m_Image IsNot Nothing Then
                lBrush.Color = Color.White
                aGraphics.FillRectangle(lBrush, m_DrawRectF)
                aGraphics.DrawImage(gCrossGrid(lIndex).m_Image, m_DrawRectF)
            End If

            If (gCrossGrid(lIndex).isGoRightImg = True) Then
                aGraphics.DrawImage(gGoRightImage.Image, m_DrawRectF)
            End If
            If (gCrossGrid(lIndex).isGoDownImg = True) Then
                aGraphics.DrawImage(gGoDownImage.Image, m_DrawRectF)
            End If

            ' Letters are shown when revealed, and always while editing.
            If ((gCrossGrid(lIndex).type = "letter") AndAlso ((gCrossGrid(lIndex).isDataVisible = True) Or (AnIsEdit = True))) Then
                If m_Font Is Nothing = False Then
                    aGraphics.DrawString(gCrossGrid(lIndex).letter, m_Font, m_DrawBrush, m_DrawRectF, m_DrawFormat)
                End If
            End If

            ' Prints the cell's letter small in the cell's top-left corner, in addition to the
            ' centred letter.
            If (gShowGridIndex = True) Then
                aGraphics.DrawString(gCrossGrid(lIndex).letter, _
                  New Font("Verdana", 8), New SolidBrush(Color.Black), _
                  CSng(X), _
                  CSng(Y))
            End If
        Next
        lBrush.Dispose()
        lBrush = Nothing
    End Sub
    ''' <summary>
    ''' Previews placing a word whose image sits at gGridIndex and whose letters follow right (step
    ''' 1) or down (step gCols). It draws the letters and flags every conflicting cell through
    ''' isWrong, gWordPosOK and gInfoStr for DrawErrors and the caller. Nothing is stored in the
    ''' grid.
    ''' </summary>
    Public Sub DrawCurrentWord(ByRef aGraphics As Graphics, ByRef aWordData As WordDataClass)
        If ((aWordData.word.Length = 0) Or (aWordData.word = "---")) Then Exit Sub
        If aWordData.word = "" Then Exit Sub

        If ((gGridIndex < 0) Or (gGridIndex > UBound(gCrossGrid))) Then Exit Sub

        Dim lIndex As Long
        Dim lIndex2 As Long
        Dim lDir As Long
        Dim lStep As Long
        Dim lDrawRect As Rectangle

        ' Clears all earlier error flags so that only this preview's conflicts remain marked.
        For lIndex = 0 To UBound(gCrossGrid)
            gCrossGrid(lIndex).isWrong = False
        Next
        lIndex = gGridIndex

        gInfoStr = "Placera ordet med vänsterknapp, rotera med höger."
        gWordPosOK = True
        'Init
        If gCrossGrid(lIndex).type = "image" Then
            If gCrossGrid(lIndex).imageStr <> aWordData.imageStr Then
                gInfoStr = "De rödmarkerade rutorna kan inte placeras. Olika bilder."
                gWordPosOK = False
                gCrossGrid(lIndex).isWrong = True
            End If
        End If
        If ((gCrossGrid(lIndex).type <> "image") And (gCrossGrid(lIndex).type <> "")) Then
            gInfoStr = "De rödmarkerade rutorna kan inte placeras. Bokstav under."
            gWordPosOK = False
            gCrossGrid(lIndex).isWrong = True
        End If

        If ((aWordData.imagePic Is Nothing = False) AndAlso (aWordData.imagePic Is Nothing = False)) Then
            lDrawRect = New Rectangle(gCrossGrid(lIndex).X, gCrossGrid(lIndex).Y, gCrossGrid(lIndex).w, gCrossGrid(lIndex).h)
            aGraphics.DrawImage(aWordData.imagePic, lDrawRect)
        End If

        If (gWordHDir = True) Then
            lDir = 1
        Else
            lDir = gCols
        End If

        ' Each letter steps from the previous cell. A turn marker on the cell just reached changes
        ' the step for the following letters only.
        For lIndex2 = 0 To Len(aWordData.word) - 1
            'Draw letter from a word
            lIndex = lIndex + lDir
            ' Remembers the step taken into this cell before any turn marker changes it, so the
            ' edge check below judges the move that actually happened.
            lStep = lDir
            If (lIndex <= UBound(gCrossGrid)) Then

                If (gCrossGrid(lIndex).isTurnDown = True) Then lDir = gCols
                If (gCrossGrid(lIndex).isTurnRight = True) Then lDir = 1

                m_DrawRectF.X = gCrossGrid(lIndex).X
                m_DrawRectF.Y = gCrossGrid(lIndex).Y

                If m_Font Is Nothing = False Then
                    aGraphics.DrawString(aWordData.m_Letter(lIndex2), m_Font, m_DrawBrush, m_DrawRectF, m_DrawFormat)
                End If

                ' Moving right onto a first-column cell means the word ran off the right edge,
                ' whether it started right or turned right.
                If (gCrossGrid(lIndex).isRowStart = True And lStep = 1) Then
                    gInfoStr = "Ordet är utanför korsordet."
                    gWordPosOK = False
                    gCrossGrid(lIndex).isWrong = True
                End If

                ' An existing letter may be shared only when it is identical; a crossing with a
                ' different letter is a conflict.
                If (gCrossGrid(lIndex).letter <> "") Then
                    If gCrossGrid(lIndex).letter <> aWordData.m_Letter(lIndex2) Then
                        gInfoStr = "De rödmarkerade rutorna kan inte placeras. Olika bokstäver."
                        gWordPosOK = False
                        gCrossGrid(lIndex).isWrong = True
                    End If
                End If

                If ((gCrossGrid(lIndex).type <> "letter") And (gCrossGrid(lIndex).type <> "")) Then
                    gInfoStr = "De rödmarkerade rutorna kan inte placeras. Bild ivägen."
                    gWordPosOK = False
                    gCrossGrid(lIndex).isWrong = True
                End If
            Else
                ' Running past the last cell flags the head cell, since no cell exists to mark.
                gInfoStr = "Ordet är utanför korsordet."
                gWordPosOK = False
                gCrossGrid(gGridIndex).isWrong = True
            End If
        Next lIndex2
    End Sub

    ''' <summary>
    ''' In edit mode every cell gets a grid line; in play mode only cells with content, a hidden
    ''' image or visible data do, so empty cells stay invisible.
    ''' </summary>
    Private Sub DrawSquares(ByRef aGraphics As Graphics, ByVal IsEdit As Boolean)
        Dim lIndex As Long
        m_DrawPen.Color = Color.Black
        For lIndex = 0 To UBound(gCrossGrid)
            m_DrawRect.X = gCrossGrid(lIndex).X
            m_DrawRect.Y = gCrossGrid(lIndex).Y
            m_DrawRect.Width = gCrossGrid(lIndex).w
            m_DrawRect.Height = gCrossGrid(lIndex).h

            If (IsEdit = True) Then
                aGraphics.DrawRectangle(m_DrawPen, m_DrawRect)
            Else
                If ((gCrossGrid(lIndex).type <> "") OrElse (gCrossGrid(lIndex).isHiddenImage = True)) Then
                    aGraphics.DrawRectangle(m_DrawPen, m_DrawRect)
                End If
                If (gCrossGrid(lIndex).isDataVisible = True) Then
                    aGraphics.DrawRectangle(m_DrawPen, m_DrawRect)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Outlines every cell linked to the current head through either slot, then in edit mode draws
    ''' the direction arrow, matching gWordHDir, over the current cell.
    ''' </summary>
    Private Sub DrawSelected(ByRef aGraphics As Graphics, ByVal AnIsEdit As Boolean)
        Dim lIndex As Integer
        If (gHeadIndex <> -1) Then
            For lIndex = 0 To UBound(gCrossGrid)
                m_DrawRect.X = gCrossGrid(lIndex).X
                m_DrawRect.Y = gCrossGrid(lIndex).Y
                m_DrawRect.Width = gCrossGrid(lIndex).w
                m_DrawRect.Height = gCrossGrid(lIndex).h
                If ((gCrossGrid(lIndex).headId(0) = gHeadIndex) Or (gCrossGrid(lIndex).headId(1) = gHeadIndex)) Then
                    aGraphics.DrawRectangle(m_SelPen, m_DrawRect)
                End If
            Next
        End If

        'Draw selected GridIndex last
        If ((gGridIndex <> -1)) Then
            lIndex = gGridIndex
            m_DrawRect.X = gCrossGrid(lIndex).X
            m_DrawRect.Y = gCrossGrid(lIndex).Y
            m_DrawRect.Width = gCrossGrid(lIndex).w
            m_DrawRect.Height = gCrossGrid(lIndex).h
            If AnIsEdit = True Then
                If (gWordHDir = True) Then
                    aGraphics.DrawImage(gEditRightImage.Image, m_DrawRect)
                Else
                    aGraphics.DrawImage(gEditDownImage.Image, m_DrawRect)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Outlines the cells flagged by DrawCurrentWord by switching the selection pen to red for the
    ''' loop and then restoring its colour.
    ''' </summary>
    Public Sub DrawErrors(ByRef aGraphics As Graphics)
        Dim lOldColor As Color = m_SelPen.Color
        m_SelPen.Color = Color.Red
        If gCrossGrid Is Nothing Then Exit Sub

        Dim lIndex As Integer
        For lIndex = 0 To UBound(gCrossGrid)
            If gCrossGrid(lIndex).isWrong = True Then
                m_DrawRect.X = gCrossGrid(lIndex).X
                m_DrawRect.Y = gCrossGrid(lIndex).Y
                m_DrawRect.Width = gCrossGrid(lIndex).w
                m_DrawRect.Height = gCrossGrid(lIndex).h

                aGraphics.DrawRectangle(m_SelPen, m_DrawRect)
            End If
        Next

        m_SelPen.Color = lOldColor
    End Sub
    ''' <summary>
    ''' Resets the conflict flags without drawing, for example once a placement has been accepted or
    ''' cancelled.
    ''' </summary>
    Public Sub ClearErrors()
        Dim lIndex As Integer
        For lIndex = 0 To UBound(gCrossGrid)
            gCrossGrid(lIndex).isWrong = False
        Next
    End Sub
    ''' <summary>
    ''' Tries bold pixel-sized fonts from aMaxSize down to 8 and keeps the first size at which the
    ''' widest and tallest string in g_Alfabet, as measured by MeasureString, both fit within
    ''' aMaxSize. Failed sizes are disposed, and if even size 8 fails, aFont is returned as Nothing.
    ''' </summary>
    Public Sub SetLargestFont(ByRef aGraphics As Graphics, ByRef aFont As Font, ByVal aMaxSize As Integer)
        Dim i As Integer
        Dim aStrSize As SizeF
        Dim lMaxWidth As Double
        Dim lMaxHeight As Double
        Dim lLetter As String

        For i = aMaxSize To 8 Step -1
            aFont = New System.Drawing.Font("Comic sans ms", i, FontStyle.Bold, GraphicsUnit.Pixel)

            lMaxWidth = 0
            lMaxHeight = 0
            For Each lLetter In g_Alfabet
                aStrSize = aGraphics.MeasureString(lLetter, aFont)
                If aStrSize.Width > lMaxWidth Then
                    lMaxWidth = aStrSize.Width
                End If
                If aStrSize.Height > lMaxHeight Then
                    lMaxHeight = aStrSize.Height
                End If
            Next
            ' Leaves the loop before the disposal below, so the fitting font survives in the ByRef
            ' parameter.
            If ((lMaxWidth <= aMaxSize) And (lMaxHeight <= aMaxSize)) Then Exit For

            aFont.Dispose()
            aFont = Nothing
        Next

    End Sub
End Class
