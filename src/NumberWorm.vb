''' <summary>
''' A counting game form: a number and a worm body part are announced, the player clicks the
''' matching number button and then the matching part button, and that many copies of the part
''' appear on the worm. NewGame builds the order of parts and the count for each step.
''' SpeechTimer_Tick voices the prompts as a small state machine. MouseClick checks the two clicks
''' in order, and ShowParts and NextPart advance the step. After the sixth part, AnimTimer_Tick
''' walks the worm and its parts to the right and then starts NewGameTimer. m_FindIndex, m_IsNumber
''' and m_SelNum carry the step state between these handlers.
''' </summary>
Public Class NumberWorm
Inherits GameBaseForm

    Private m_Worm As New SpriteClass
    ''' <summary>
    ''' The values double as indices into m_AllParts and m_PartBtnList, and as the number in the
    ''' part image file names.
    ''' </summary>
    Private Enum WormPart
        EYE = 0
        EAR = 1
        MOUTH = 2
        ANTENNA = 3
        DOT = 4
        LEG = 5
    End Enum
    ''' <summary>
    ''' One inner list per WormPart, each holding nine copies of that part's sprite, so up to nine
    ''' can be shown at once.
    ''' </summary>
    Private m_AllParts As New List(Of List(Of SpriteClass))
    Private m_PartBtnList As New List(Of SpriteClass)
    ''' <summary>
    ''' m_FindNumList and m_FindTypeList are parallel: entry i is the part to add at step i and how
    ''' many of it.
    ''' </summary>
    Private m_FindNumList As New List(Of Integer)
    Private m_FindTypeList As New List(Of Integer)
    Private m_FindIndex As Integer = 0
    ''' <summary>
    ''' Holds the number accepted in the current step, or -1 when none has been accepted yet.
    ''' </summary>
    Private m_SelNum As Integer = 0
    Private m_NumBarY As Integer = 0
    ''' <summary>
    ''' True while a number click is expected, and false once the right number is chosen and a part
    ''' click is expected.
    ''' </summary>
    Private m_IsNumber As Boolean = True

    Private m_ShowSndFiles As New List(Of String)
    Private m_WalkMusic As New MMedia
    Private m_DressSnd As New MMedia
    Private m_Speech As New MMedia
    ''' <summary>
    ''' The Tag holds the speech step; 9 marks the first game after the form loads.
    ''' </summary>
    Private m_SpeechTimer As New Timer

    Public Sub New()

        m_GameBaseName = "numbers"
        m_GameName = "numberworm"

    End Sub

    Private Sub NumberWorm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
        m_SpeechTimer.Tag = 9
        ' Sprites must be loaded before SetupForm, because the layout reads their sizes, and
        ' NewGame then relies on that layout.
        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()
        Refresh()
    End Sub

    Private Sub LoadGfx()
        LoadInterfaceNumbers()
        m_Worm.Load(AppPath() & "gfx\numberworm\worm.png", g_WPerc, g_HPerc, Me)
        For i As Integer = 0 To 5
            Dim tempList As New List(Of SpriteClass)
            For j As Integer = 0 To 8
                Dim tempSprite As New SpriteClass
                tempSprite.Load(AppPath() & "gfx\numberworm\part" & i & ".png", g_WPerc, g_HPerc, Me)
                ' For eye, ear, mouth and antenna, the first frame of each odd-indexed copy is
                ' mirrored horizontally.
                If i <= 3 Then
                    If j Mod 2 > 0 Then
                        MirrorImage(tempSprite.GetImage(0))
                    End If
                End If
                ' Legs get three extra frames, which AnimTimer_Tick cycles to animate walking.
                If i = WormPart.LEG Then
                    tempSprite.Load(AppPath() & "gfx\numberworm\part" & i & "b.png", g_WPerc, g_HPerc, Me)
                    tempSprite.Load(AppPath() & "gfx\numberworm\part" & i & "c.png", g_WPerc, g_HPerc, Me)
                    tempSprite.Load(AppPath() & "gfx\numberworm\part" & i & "d.png", g_WPerc, g_HPerc, Me)
                End If
                tempSprite.m_ID = i
                tempList.Add(tempSprite)
            Next
            m_AllParts.Add(tempList)
            Dim tempBtn As New SpriteClass
            tempBtn.Load(AppPath() & "gfx\numberworm\partbtn" & i & ".png", g_WPerc, g_HPerc, Me)
            tempBtn.m_ID = i
            m_PartBtnList.Add(tempBtn)
        Next
        ' Next(0, 3) picks background 0, 1 or 2.
        m_Background.Load(AppPath() & "gfx\numberworm\backgrounds\bg" & m_Rnd.Next(0, 3) & ".png", g_WPerc, g_HPerc, Me)
        m_Background.SetRect(Me.ClientRectangle)
    End Sub

    Private Sub LoadSfx()
        m_ShowSndFiles.Clear()
        Dim di As New IO.DirectoryInfo(AppPath() & "sfx\numberworm\")
        ' Every dress*.wav file in the folder becomes a candidate; if there are none,
        ' PlayRndDressSound does nothing.
        Dim aryFi As IO.FileInfo() = di.GetFiles("dress*.wav")
        Dim fi As IO.FileInfo
        For Each fi In aryFi
            m_ShowSndFiles.Add(fi.FullName)
        Next
    End Sub

    Private Sub NumberWorm_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' The timer is stopped before media and sprites are released, so no tick runs against
        ' closed media.
        m_SpeechTimer.Stop()
        RemoveHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
        CleanUpSpriteList(m_PartBtnList)
        m_Worm.CleanUp()
        For Each list As List(Of SpriteClass) In m_AllParts
            CleanUpSpriteList(list)
        Next
        m_WalkMusic.CloseMedia()
        m_DressSnd.CloseMedia()
        m_Speech.CloseMedia()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False)
        ToogleCommonExtras(False, False)
        m_Worm.CenterRectX(Me.ClientRectangle)
        ' Part positions are offsets from the worm's top-left, so the worm must be placed before
        ' SetupPartPositions runs.
        m_Worm.m_Rect.Y = Me.ClientRectangle.Height * 0.28
        For i As Integer = 0 To 5
            SetupPartPositions(i, m_AllParts.Item(i))
        Next
        Dim allButtonWidth As Integer = 0
        Dim margin As Integer = CInt(50 * g_HPerc)
        For Each btn As SpriteClass In m_PartBtnList
            allButtonWidth += btn.m_Rect.Width
        Next
        ' Total row width is the button widths plus one margin between each pair; for example, six
        ' 100-pixel buttons with a 50-pixel margin give 600 + 250 = 850, so the row starts at half
        ' the width minus 425.
        allButtonWidth += (margin * (m_PartBtnList.Count - 1))
        Dim runningX As Integer = CInt((Me.ClientRectangle.Width * 0.5) - (allButtonWidth * 0.5))
        Dim yPos As Integer = CInt(Me.ClientRectangle.Height * 0.1)
        For Each btn As SpriteClass In m_PartBtnList
            ' Each button is centred vertically on the line at 10% of the form height.
            btn.SetPos(runningX, yPos - (btn.m_Rect.Height * 0.5))
            runningX += (btn.m_Rect.Width + margin)
        Next
        For Each spr As SpriteClass In m_InterfaceNumbers
            spr.m_Rect.Y = Me.ClientRectangle.Height * 0.88
        Next
        m_NumBarY = CInt(m_InterfaceNumbers(0).m_Rect.Top)
    End Sub

    ''' <summary>
    ''' Offsets are in design units, scaled by g_HPerc on both axes and added to the worm's
    ''' position. Copy i goes to entry i, so showing the first n copies fills positions in table
    ''' order. The lists hold nine items, matching the nine-entry tables.
    ''' </summary>
    Private Sub SetupPartPositions(ByVal aPart As WormPart, ByRef aPartList As List(Of SpriteClass))
        Dim xPosList(8) As Integer
        Dim yPosList(8) As Integer
        Select Case aPart
            Case WormPart.EYE
                ' Eyes come in pairs at matching heights, moving inward pair by pair, and the
                ' ninth sits near the middle; antennas use the same pattern at negative y, above
                ' the worm.
                xPosList = New Integer(8) {685, 885, 710, 860, 735, 835, 760, 810, 773}
                yPosList = New Integer(8) {75, 75, 70, 70, 65, 65, 60, 60, 55}
            Case WormPart.EAR
                Dim xList() As Integer = {640, 930, 640, 930, 655, 915, 670, 895, 695}
                Dim yList() As Integer = {0, 0, 50, 50, 100, 100, 150, 150, 200}
                xPosList = xList
                yPosList = yList
            Case WormPart.MOUTH
                Dim xList() As Integer = {725, 775, 825, 730, 780, 830, 735, 785, 835}
                Dim yList() As Integer = {125, 125, 125, 165, 165, 165, 205, 205, 205}
                xPosList = xList
                yPosList = yList
            Case WormPart.DOT
                Dim xList() As Integer = {165, 215, 260, 315, 370, 430, 500, 560, 620}
                Dim yList() As Integer = {296, 302, 309, 310, 313, 316, 313, 313, 297}
                xPosList = xList
                yPosList = yList
            Case WormPart.ANTENNA
                Dim xList() As Integer = {685, 885, 710, 860, 735, 835, 760, 810, 785}
                Dim yList() As Integer = {-75, -75, -70, -70, -65, -65, -60, -60, -55}
                xPosList = xList
                yPosList = yList
            Case WormPart.LEG
                Dim xList() As Integer = {664, 600, 532, 466, 405, 342, 276, 209, 141}
                Dim yList() As Integer = {375, 380, 390, 389, 388, 384, 380, 378, 365}
                xPosList = xList
                yPosList = yList
        End Select
        For i As Integer = 0 To aPartList.Count - 1
            aPartList.Item(i).SetPos(CInt(xPosList(i) * g_HPerc + m_Worm.m_Rect.X), CInt(yPosList(i) * g_HPerc + m_Worm.m_Rect.Y))
        Next
    End Sub

    Public Overrides Sub NewGame()
        ' The worm returns to the centre, and the parts are repositioned because the previous walk
        ' shifted them to the right.
        m_Worm.ResetTimer()
        m_Worm.CenterRectX(Me.ClientRectangle)
        m_Worm.m_XMov = 100
        m_IsNumber = True
        m_FindIndex = 0

        For i As Integer = 0 To m_AllParts.Count - 1
            Dim partList As List(Of SpriteClass) = m_AllParts.Item(i)
            SetupPartPositions(i, partList)
            For Each spr As SpriteClass In partList
                spr.m_bVisible = False
            Next
        Next
        For Each btn As SpriteClass In m_PartBtnList
            btn.m_bVisible = True
        Next
        For Each btn As SpriteClass In m_InterfaceNumbers
            btn.m_bVisible = True
        Next
        m_FindTypeList.Clear()
        ' The five non-leg parts are shuffled and the leg is always appended last, giving six
        ' steps per round.
        For i As Integer = 0 To 4
            m_FindTypeList.Add(i)
        Next
        ShuffleList(m_FindTypeList)
        m_FindTypeList.Add(WormPart.LEG)
        Dim maxNum As Integer = 9
        ' Level 0 asks for counts 1 to 4, level 1 for 1 to 6, and level 2 or any other level for 1
        ' to 9, since Next's upper bound is exclusive.
        If g_Profile.m_Level(GetMixID) = 0 Then
            maxNum = 4
        End If
        If g_Profile.m_Level(GetMixID) = 1 Then
            maxNum = 6
        End If
        If g_Profile.m_Level(GetMixID) = 2 Then
            maxNum = 9
        End If
        m_FindNumList.Clear()
        For Each partInt As Integer In m_FindTypeList
            m_FindNumList.Add(m_Rnd.Next(1, maxNum + 1))
        Next
        m_SelNum = -1
        ' The first game after loading waits 6500 ms before the intro, and later games wait 2000
        ' ms; Tag 0 then selects the intro clip.
        If m_SpeechTimer.Tag = 9 Then
            m_SpeechTimer.Interval = 6500
        Else
            m_SpeechTimer.Interval = 2000
        End If
        m_SpeechTimer.Tag = 0
        m_SpeechTimer.Start()
        Refresh()
    End Sub

    Private Sub PlayRndDressSound()
        If m_ShowSndFiles.Count = 0 Then Exit Sub
        ' Next's upper bound is exclusive, so any index in the list can be picked.
        Dim sndFile As String = m_ShowSndFiles(m_Rnd.Next(0, m_ShowSndFiles.Count))
        m_DressSnd.OpenMedia(sndFile)
        m_DressSnd.PlayMedia()
    End Sub

    Private Sub NumberWorm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each btn As SpriteClass In m_PartBtnList
            If btn.IsUnder(e.X, e.Y) Then
                Cursor = Cursors.Hand
                Exit Sub
            End If
        Next
        For Each btn As SpriteClass In m_InterfaceNumbers
            If btn.IsUnder(e.X, e.Y) Then
                Cursor = Cursors.Hand
                Exit Sub
            End If
        Next
    End Sub

    Private Sub NumberWorm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        For Each btn As SpriteClass In m_InterfaceNumbers
            If btn.IsUnder(e.X, e.Y) Then
                ' Only the requested number is accepted, and only during the number phase; a
                ' number clicked during the part phase plays the wrong sound and keeps m_SelNum.
                If btn.m_ID = m_FindNumList(m_FindIndex) And m_IsNumber Then
                    btn.SetFrame(1)
                    m_IsNumber = False
                    m_SelNum = btn.m_ID
                    m_CorrectSnd.PlayMedia()
                    m_SpeechTimer.Stop()
                    ' Restarting with Tag 2 makes the next tick announce the part for the chosen
                    ' count.
                    m_SpeechTimer.Tag = 2
                    m_SpeechTimer.Start()
                    Exit Sub
                Else
                    If m_IsNumber Then
                        m_SelNum = -1
                    End If
                    m_WrongSnd.PlayMedia()
                    Exit Sub
                End If
            End If
        Next
        For Each btn As SpriteClass In m_PartBtnList
            If btn.IsUnder(e.X, e.Y) Then
                ' A part click is rejected if no number was accepted, the part is not the
                ' requested one, or the number phase is still active.
                If m_SelNum < 0 Or btn.m_ID <> m_FindTypeList(m_FindIndex) Or m_IsNumber Then
                    m_WrongSnd.PlayMedia()
                    Exit Sub
                End If
                m_SpeechTimer.Stop()
                PlayRndDressSound()
                ' The parts are shown and painted before NextPart, so the last part is visible
                ' when the walk begins.
                ShowParts(btn.m_ID)
                Refresh()
                NextPart()
                Exit Sub
            End If
        Next
        Refresh()
    End Sub

    ''' <summary>
    ''' Advances to the next step and returns to the number phase. After the last step it hides all
    ''' buttons, loads the walk music and schedules the walk after 3000 ms. Otherwise the next
    ''' number is announced after 1500 ms.
    ''' </summary>
    Private Sub NextPart()
        m_FindIndex += 1
        m_IsNumber = True
        If m_FindIndex >= m_FindTypeList.Count Then
            m_FindIndex = 0
            For Each btn As SpriteClass In m_PartBtnList
                btn.m_bVisible = False
            Next
            For Each btn As SpriteClass In m_InterfaceNumbers
                btn.m_bVisible = False
            Next
            Refresh()
            m_WalkMusic.OpenMedia(AppPath() & "music\numberworm\walk" & m_Rnd.Next(0, 2) & ".wav")
            AnimTimer.Tag = 0
            AnimTimer.Interval = 3000
            AnimTimer.Start()
        Else
            m_SpeechTimer.Tag = 1
            m_SpeechTimer.Interval = 1500
            m_SpeechTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Shows the first m_SelNum copies of the part; a single mouth uses copy 1 (x 775) instead of
    ''' copy 0, since copy 1 lies midway between 725 and 825 in the top row.
    ''' </summary>
    Private Sub ShowParts(ByVal aPartId As WormPart)
        Dim partList As List(Of SpriteClass) = m_AllParts.Item(aPartId)
        If m_SelNum = 1 And aPartId = WormPart.MOUTH Then
            partList(1).m_bVisible = True
        Else
            For i As Integer = 0 To m_SelNum - 1
                partList(i).m_bVisible = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the word used in speech file names, or an empty string for an index outside
    ''' WormPart.
    ''' </summary>
    Private Function GetTypeString(ByVal anIndex As Integer)
        Select Case anIndex
            Case WormPart.EYE
                Return "eye"
            Case WormPart.EAR
                Return "ear"
            Case WormPart.MOUTH
                Return "mouth"
            Case WormPart.ANTENNA
                Return "antenna"
            Case WormPart.DOT
                Return "dot"
            Case WormPart.LEG
                Return "leg"
        End Select
        Return ""
    End Function

    Private Sub AnimTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' The first tick starts the music and switches to 100 ms frames for the walk.
        If AnimTimer.Tag = 0 Then
            m_WalkMusic.PlayMedia()
            AnimTimer.Tag = 1
            AnimTimer.Interval = 100
        End If
        ' The walk continues while the music plays or the worm has not passed the right edge; it
        ' stops only when both are finished.
        If m_WalkMusic.IsPlaying() Or m_Worm.m_Rect.X < ClientRectangle.Width Then
            For Each spr As SpriteClass In m_AllParts.Item(WormPart.LEG)
                spr.NextFrame(True, True)
            Next
            Dim oldX As Integer = CInt(m_Worm.m_Rect.X)
            m_Worm.Update()
            ' Every part is moved by the worm's own offset from Update, so the parts stay attached
            ' to the worm.
            Dim xOff As Integer = CInt(m_Worm.m_Rect.X - oldX)
            For i As Integer = 0 To 5
                For Each spr As SpriteClass In m_AllParts.Item(i)
                    spr.m_Rect.X += xOff
                Next
            Next
            Refresh()
        Else
            ' Tag 1 with a one-second interval hands control to NewGameTimer.
            AnimTimer.Stop()
            NewGameTimer.Tag = 1
            NewGameTimer.Interval = 1000
            NewGameTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Each step sets the interval to the clip's length, so the next step fires when the clip ends.
    ''' Step 0 plays the intro. Step 1 announces the number. Step 2 announces the part, using the
    ''' file with prefix "2", or prefix "1" when the count is 1. Step 3 waits 4000 ms and then
    ''' repeats the prompt for the current phase.
    ''' </summary>
    Private Sub SpeechTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case m_SpeechTimer.Tag
            Case 0
                m_Speech.OpenMedia(g_SpeechPath & "numberworm\start.wav")
                m_SpeechTimer.Interval = m_Speech.Length()
                m_SpeechTimer.Tag = 1
                m_Speech.PlayMedia()
            Case 1
                Dim typeString As String = GetTypeString(m_FindTypeList.Item(m_FindIndex))
                ' A count of one uses a single clip that names the part too, so the flow jumps
                ' straight to the waiting step 3.
                If m_FindNumList.Item(m_FindIndex) = 1 Then
                    m_Speech.OpenMedia(g_SpeechPath & "numberworm\1" & typeString & ".wav")
                    m_SpeechTimer.Tag = 3
                Else
                    m_Speech.OpenMedia(g_SpeechPath & "numberworm\" & m_FindNumList.Item(m_FindIndex) & ".wav")
                    m_SpeechTimer.Tag = 2
                End If
                m_SpeechTimer.Interval = m_Speech.Length()
                m_Speech.PlayMedia()
            Case 2
                Dim typeString As String = "2" & GetTypeString(m_FindTypeList.Item(m_FindIndex))
                If m_FindNumList.Item(m_FindIndex) = 1 Then
                    typeString = "1" & GetTypeString(m_FindTypeList.Item(m_FindIndex))
                End If
                m_Speech.OpenMedia(g_SpeechPath & "numberworm\" & typeString & ".wav")
                m_SpeechTimer.Interval = m_Speech.Length()
                m_Speech.PlayMedia()
                m_SpeechTimer.Tag = 3
            Case 3
                m_SpeechTimer.Interval = 4000
                If m_IsNumber Then
                    m_SpeechTimer.Tag = 1
                Else
                    m_SpeechTimer.Tag = 2
                End If
        End Select
        Refresh()
    End Sub

    Private Sub NumberWorm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Drawing runs back to front, so the part sprites, drawn last, appear on top of the worm.
        m_Background.Draw(e.Graphics)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        m_Worm.Draw(e.Graphics)
        For Each spr As SpriteClass In m_PartBtnList
            spr.Draw(e.Graphics)
        Next
        For Each list As List(Of SpriteClass) In m_AllParts
            For Each spr As SpriteClass In list
                spr.Draw(e.Graphics)
            Next
        Next
    End Sub

End Class
