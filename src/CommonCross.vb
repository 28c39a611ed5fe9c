''' <summary>
''' Manages the list of crossword puzzle files for the session and the data behind each grid cell.
''' LoadCrosses fills the shared gCrossFiles collection with .mcr paths from a language- and
''' size-specific folder built by GetCrossPath. SetupLevel then narrows that list to a slice chosen
''' by the profile's level and shuffles it. CrossGridData holds one cell's layout, word and letter
''' data and state flags. It can also hold an optional frame animation: LoadAnimation must run
''' before StartAnim, two timers step the frames, and CleanUp releases the images and timers.
''' </summary>
Module CrossCommon
    ''' <summary>
    ''' Full paths of puzzle files, in a 1-based Collection shared by LoadCrosses and SetupLevel.
    ''' </summary>
    Public gCrossFiles As New Collection
    Public Function LoadCrosses(ByVal aSize As String, ByVal anAddToPrevious As Boolean) As Boolean
        ' With anAddToPrevious set, new paths are appended to the existing ones, so loading the
        ' same size twice lists its files twice.
        If (Not anAddToPrevious) Then
            gCrossFiles.Clear()
        End If

        Dim tmpCrossPath As String = GetCrossPath(aSize)
        ' Dir with a pattern returns only the first matching file name, without its folder; each
        ' later Dir() call returns the next match, and "" when none are left.
        Dim tmpFileName As String = Dir(tmpCrossPath & "*.mcr")

        Do While (Not tmpFileName = "")
            gCrossFiles.Add(tmpCrossPath & tmpFileName)
            tmpFileName = Dir()
        Loop

        ' The test is on the whole collection, so when appending, an empty folder still returns
        ' True if earlier entries exist.
        If (gCrossFiles.Count = 0) Then
            Return False
        End If
        Return True
    End Function

    '***************************************************************************
    Public Function GetCrossPath(ByVal aSize As String) As String
        Dim tmpCrossPath As String

        ' Matching is exact, so any other value, including "" or "Small", selects the large
        ' folder.
        If (aSize = "small") Then
            tmpCrossPath = g_DataPath & "crosswords\" & g_Lang & "\small\"
        ElseIf (aSize = "medium") Then
            tmpCrossPath = g_DataPath & "crosswords\" & g_Lang & "\medium\"
        Else
            tmpCrossPath = g_DataPath & "crosswords\" & g_Lang & "\large\"
        End If

        Return tmpCrossPath
    End Function

    '***************************************************************************
    Public Function GetCrossFilename(ByVal aCrossPath As String) As String
        Dim tmpResultPath As String = ""
        If (aCrossPath = "") Then
            Return tmpResultPath
        End If

        ' InStrRev gives the 1-based position of the last backslash, or 0 if there is none. As a
        ' 0-based Substring start, that position lands just after the backslash.
        Dim tmpPos As Long = InStrRev(aCrossPath, "\", -1, CompareMethod.Text)

        ' Example: "C:\d\a.mcr" has length 10 and its last backslash at position 5, so
        ' Substring(5, 10 - 5 - 4) returns "a". Paths without the .mcr ending give "".
        If (aCrossPath.Substring(Len(aCrossPath) - 4) = ".mcr") Then
            tmpResultPath = aCrossPath.Substring(tmpPos, Len(aCrossPath) - tmpPos - 4)
        End If

        Return tmpResultPath
    End Function

    '***************************************************************************
    Public Sub SetupLevel(ByVal aMixId As Integer)
        Dim i As Integer
        Dim endIndex As Integer
        Dim tmpLevel As Integer
        Dim tmpColl As New List(Of String)

        ' The level is stored per mix id in the profile, so each mix keeps its own difficulty.
        tmpLevel = g_Profile.m_Level(aMixId)

        ' Both bounds are inclusive 1-based indexes. A level outside 0 to 2 returns early and
        ' leaves the list unfiltered and unshuffled.
        Select Case tmpLevel
            Case 0
                i = 1
                endIndex = 30
            Case 1
                i = 30
                endIndex = 60
            Case 2
                i = 60
                endIndex = gCrossFiles.Count
            Case Else
                Return
        End Select

        ' The selected items are copied out first because the clear below would otherwise discard
        ' them before they are re-added.
        For x As Integer = i To endIndex
            tmpColl.Add(gCrossFiles(x))
        Next

        gCrossFiles.Clear()

        For Each it As String In tmpColl
            gCrossFiles.Add(it)
        Next

        ' Shuffling happens after filtering, so only the chosen slice is randomised.
        ShuffleCollection(gCrossFiles)

    End Sub
End Module

Public Class CrossGridData
    Public X As Long
    Public Y As Long
    Public w As Double
    Public h As Double
    Public isRowStart As Boolean
    Public bgColor As Color
    Public word As String
    Public wordSound As String
    Public type As String
    Public imageStr As String
    Public letter As String
    Public m_Image As Drawing.Image
    Public m_ImageColl As Collection
    Public m_ImageFrame As Integer = 0
    ''' <summary>
    ''' These three arrays each have two slots, index 0 and 1. CleanUp sets the ids and indexes to
    ''' -1 and the sounds to "".
    ''' </summary>
    Public headId(1) As Long
    Public letterIndex(1) As Long
    Public LetterSound(1) As String

    Public isTurnRight As Boolean
    Public isTurnDown As Boolean

    Public isBlockRightImg As Boolean
    Public isBlockDownImg As Boolean

    Public isGoRightImg As Boolean
    Public isGoDownImg As Boolean

    Public isWrong As Boolean
    Public isDataVisible As Boolean
    Public isSelected As Boolean
    Public isHiddenImage As Boolean
    Public isTemp As Boolean
    Public isDone As Boolean

    Public m_IsAnim As Boolean
    Public m_IsAnimActive As Boolean

    Private m_AnimTimer As Timer
    Private m_AnimEndTimer As Timer

    Private m_DrawingForm As Form

    '---------------------------------------------------------------------------
    Public Sub New()
        X = 0
        Y = 0
        w = 0
        h = 0
        isRowStart = False

        ' CleanUp does not touch X, Y, w, h or isRowStart, so a cell can be reset while keeping
        ' its place in the grid.
        CleanUp()
    End Sub

    '---------------------------------------------------------------------------
    Public Sub CleanUp()
        bgColor = Color.White
        word = ""
        wordSound = ""
        type = ""
        imageStr = ""
        letter = ""
        headId(0) = -1
        headId(1) = -1
        letterIndex(0) = -1
        letterIndex(1) = -1
        LetterSound(0) = ""
        LetterSound(1) = ""

        isTurnRight = False
        isTurnDown = False
        isBlockRightImg = False
        isBlockDownImg = False
        isGoRightImg = False
        isGoDownImg = False

        isWrong = False
        isDataVisible = False
        isSelected = False
        isHiddenImage = False
        isTemp = False
        isDone = False

        m_IsAnim = False
        m_IsAnimActive = False

        If (Not m_Image Is Nothing) Then
            m_Image.Dispose()
        End If
        m_Image = Nothing

        If (Not m_ImageColl Is Nothing) Then
            ' Collection items are 1-based, so the loop runs from 1 to Count.
            For i As Integer = 1 To m_ImageColl.Count
                If (Not m_ImageColl(i) Is Nothing) Then
                    m_ImageColl(i).Dispose()
                End If
            Next
            m_ImageColl.Clear()
            m_ImageColl = Nothing
        End If

        ' Only the frame timer is tested because LoadAnimation always creates both timers
        ' together. Handlers are removed before disposal so no tick reaches a cleared cell.
        If (Not m_AnimTimer Is Nothing) Then
            m_AnimTimer.Enabled = False
            m_AnimEndTimer.Enabled = False
            RemoveHandler m_AnimTimer.Tick, AddressOf AnimateTick
            RemoveHandler m_AnimEndTimer.Tick, AddressOf AnimateEndTick
            m_AnimTimer.Dispose()
            m_AnimEndTimer.Dispose()
        End If
    End Sub

    '---------------------------------------------------------------------------
    Public Sub LoadAnimation(ByVal anImageStr As String)
        ' The last four characters are dropped, assuming a dot and a three-letter extension. For
        ' example, "cat.png" gives the folder name "cat". Strings shorter than four characters
        ' make Substring throw.
        Dim cleanName As String = anImageStr.Substring(0, anImageStr.Length - 4)
        Dim tmpPath As String = AppPath() & "animations\" & cleanName & "\"
        Dim tmpDir As IO.DirectoryInfo = New IO.DirectoryInfo(tmpPath)
        ' Returning here leaves m_IsAnim False, so the cell stays a plain, non-animated image.
        If (Not tmpDir.Exists) Then
            Return
        End If
        Dim fileList As IO.FileInfo() = tmpDir.GetFiles()
        If (fileList.Length <= 0) Then
            Return
        End If
        m_ImageColl = New Collection

        For i As Long = 0 To fileList.Length - 1
            ' A file that cannot be opened as a bitmap is skipped, so the frame count can be
            ' smaller than the file count.
            Try
                Dim img As Drawing.Image = New Drawing.Bitmap(fileList(i).FullName)
                m_ImageColl.Add(img)
            Catch e As Exception
            End Try
            ' DoEvents lets the UI keep handling messages while many frames load.
            Application.DoEvents()
        Next

        ' Both timers start disabled; only StartAnim sets their intervals and enables them.
        m_AnimTimer = New Timer
        m_AnimEndTimer = New Timer
        m_AnimTimer.Enabled = False
        m_AnimEndTimer.Enabled = False
        AddHandler m_AnimTimer.Tick, AddressOf AnimateTick
        AddHandler m_AnimEndTimer.Tick, AddressOf AnimateEndTick

        m_IsAnim = True
    End Sub

    '---------------------------------------------------------------------------
    Public Sub StartAnim(ByVal aPlayTimeMS As Integer, ByVal aFrameTimerMS As Integer, ByRef aDrawingForm As Object)
        ' The end timer stops the whole animation once the play time has passed. The frame timer
        ' sets the pace of frame changes. Both need LoadAnimation to have created them first.
        m_AnimEndTimer.Interval = aPlayTimeMS
        m_AnimTimer.Interval = aFrameTimerMS
        m_AnimEndTimer.Enabled = True
        m_AnimTimer.Enabled = True
        m_DrawingForm = aDrawingForm
    End Sub

    '---------------------------------------------------------------------------
    Public Sub AnimateEndTick(ByVal sender As Object, ByVal e As EventArgs)
        m_AnimTimer.Enabled = False
        m_AnimEndTimer.Enabled = False
        m_IsAnimActive = False
    End Sub

    '---------------------------------------------------------------------------
    Public Sub AnimateTick(ByVal sender As Object, ByVal e As EventArgs)
        If (Not m_ImageColl Is Nothing) Then
            If (m_ImageColl.Count > 0) Then
                ' m_ImageFrame is 0-based, while the collection is 1-based, hence the +1. Example
                ' with 3 frames, starting at 0: the ticks show items 2, 3, 1, 2 and so on.
                m_ImageFrame = (m_ImageFrame + 1) Mod m_ImageColl.Count
                m_Image = m_ImageColl(m_ImageFrame + 1)
            End If
            If (Not m_DrawingForm Is Nothing) Then
                ' Refresh repaints the form so it draws the new m_Image.
                m_DrawingForm.Refresh()
                Application.DoEvents()
            End If
        End If
    End Sub
End Class
