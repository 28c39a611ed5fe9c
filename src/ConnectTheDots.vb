Public Class ConnectTheDots
    Inherits GameBaseForm

    '-----------------------------------------------------------------------------
    Private m_Image As SpriteClass = New SpriteClass
    Private m_Word As WordDataClass
    ''' <summary>
    ''' Last dot connected, where the rubber-band line starts. It is Nothing before the first
    ''' correct click and after ShowImage.
    ''' </summary>
    Private m_LastPos As SpriteClass = Nothing
    Private m_PosList As System.Collections.Generic.List(Of SpriteClass) = New System.Collections.Generic.List(Of SpriteClass)

    ''' <summary>
    ''' Each line is drawn twice, the 10-pixel white pen first and the 4-pixel pen on top, so it
    ''' shows as a coloured stroke with a 3-pixel white edge on each side.
    ''' </summary>
    Private m_ActiveInnerPen As Pen = New Pen(Color.Black, 4.0F)
    Private m_ActiveOuterPen As Pen = New Pen(Color.White, 10.0F)
    Private m_DoneInnerPen As Pen = New Pen(Color.Green, 4.0F)
    Private m_DoneOuterPen As Pen = New Pen(Color.White, 10.0F)

    ''' <summary>
    ''' ID of the final dot, set to m_PosList.Count - 1; the round is complete once m_NextIndex
    ''' passes it.
    ''' </summary>
    Private m_LastIndex As Integer = 0
    ''' <summary>
    ''' ID the next click must hit. Dots are numbered from 0 in the data file.
    ''' </summary>
    Private m_NextIndex As Integer = 0
    ''' <summary>
    ''' Cleared by ShowImage so that only the background and the picture are painted once the round
    ''' is complete.
    ''' </summary>
    Private m_bDrawLines As Boolean = True

    '-----------------------------------------------------------------------------
    ' Standard function
    '-----------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
        m_GameBaseName = "numbers"
        m_GameName = "connectthedots"
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadLevelWordList(True)

        'select letter path (Capital or Small)
        CommonLangList.SetLetterPath((g_Profile.m_Capital(GetMixID())))

        LoadGfx()
        LoadSfx()
        SetupForm()
        ' NewGame comes last because it sizes and centres its sprites against ClientRectangle
        ' after the form has been set up.
        NewGame()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub LoadGfx()
        LoadMascotAnim("speecha")
    End Sub

    '-----------------------------------------------------------------------------
    Private m_ShowTimer As Timer = New Timer

    '-----------------------------------------------------------------------------
    Private Sub LoadSfx()

    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Timers are stopped before the sprites are cleaned up, so a late tick cannot reach
        ' ShowImage or a repaint over released images.
        StopTimers()
        m_Image.CleanUp()
        CommonModule.CleanUpSpriteList(m_PosList)
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub StopTimers()
        AnimTimer.Stop()
        NewGameTimer.Stop()
        m_ShowTimer.Stop()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons((g_Profile.m_GameStopBtn(GetMixID())), (g_Profile.m_NextBtn(GetMixID())), False, True)
        ToogleCommonExtras(False, False)
    End Sub

    '-----------------------------------------------------------------------------
    Public Overrides Sub NewGame()
        ' Stopping the timers first keeps a pending AnimTimer or NewGameTimer tick from acting on
        ' the round that is being replaced.
        StopTimers()

        m_Word = m_WordList.NextWord()
        CommonLangList.LoadWordImage(m_Word, Me, m_Image)
        m_Image.SetHeight(Me.ClientRectangle.Height, True)
        m_Image.CenterRectX(Me.ClientRectangle)
        m_Image.m_bVisible = False

        Dim aImgBG As String = ""
        Dim aEnd As String = ""

        ' The background name inserts "bg" before the last five characters, so "house.jpeg" gives
        ' "housebg.jpeg". An imageStr shorter than five characters makes Substring throw.
        aImgBG = m_Word.imageStr.Substring(0, m_Word.imageStr.Length - 5)
        aEnd = m_Word.imageStr.Substring(m_Word.imageStr.Length - 5, 5)
        aImgBG = aImgBG + "bg" + aEnd

        m_Background.CleanUp()
        m_Background.Load(AppPath() + "gfx\images\" + aImgBG, g_WPerc, g_HPerc, Me)
        m_Background.SetHeight(Me.ClientRectangle.Height, True)
        m_Background.CenterRectX(Me.ClientRectangle)

        ' The background is placed before LoadPositions because every dot is offset by
        ' m_Background.m_Rect.
        LoadPositions()

        ' With no dots this is -1, so the first click anywhere reveals the picture at once.
        m_LastIndex = m_PosList.Count - 1

        m_NextIndex = 0
        m_bDrawLines = True

        Me.Refresh()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub LoadPositions()
        ' Old dots are released first, so a missing data file leaves the list empty instead of
        ' holding the previous word's dots.
        CommonModule.CleanUpSpriteList(m_PosList)
        Dim sFilePathName As String = g_DataPath + "connectthedots\" + m_Word.word + ".dat"

        If (System.IO.File.Exists(sFilePathName) = False) Then Return

        Try
            Dim aStreamReader As New System.IO.StreamReader(sFilePathName, System.Text.Encoding.UTF8)

            Dim aRow As String = ""
            Dim aPosX As String = ""
            Dim aPosY As String = ""
            Dim aSprite As SpriteClass

            ' Each record is three lines: dot ID, x and y. The end of the stream is only checked
            ' once per record.
            While (aStreamReader.EndOfStream = False)
                aRow = aStreamReader.ReadLine()

                aPosX = aStreamReader.ReadLine()
                aPosY = aStreamReader.ReadLine()

                aSprite = New SpriteClass
                aSprite.Load(AppPath() + "gfx\connectthedots\dot.png", g_WPerc, g_HPerc, Me)

                ' ID 0 plays numbers\1.wav and is labelled "1", so the spoken and shown numbers
                ' are one higher than the ID used for click order.
                aSprite.LoadSpeech(g_SpeechPath + "numbers\" + (CDbl(aRow) + 1).ToString + ".wav")

                aSprite.m_ID = CInt(aRow)
                ' Both axes are scaled by g_HPerc. File point (100, 50) with g_HPerc 0.5 and a
                ' background rect at (200, 0) lands at (250, 25).
                aSprite.SetPos(CDbl(aPosX) * g_HPerc + m_Background.m_Rect.X, CDbl(aPosY) * g_HPerc - m_Background.m_Rect.Y)
                aSprite.SetText((CDbl(aRow) + 1).ToString, True)
                aSprite.SetTextFontSize(16 * g_HPerc)

                m_PosList.Add(aSprite)
            End While

            aStreamReader.Close()
            aStreamReader.Dispose()
            aStreamReader = Nothing

        Catch ex As Exception
            ' A value that CDbl or CInt cannot convert ends loading here, and the dots read so far
            ' stay in the list.
            MsgBox("Internal Error. LoadPositions: " + ex.Message, MsgBoxStyle.Critical, g_Title)
        End Try
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub SavePositions()
        ' Writes each dot's m_ID and its on-screen m_Rect X and Y in list order, in the three-line
        ' records LoadPositions reads. Cancelling the dialog writes nothing.
        Dim aSaveFileDia As New SaveFileDialog

        aSaveFileDia.FileName = m_Word.word + ".dat"
        aSaveFileDia.InitialDirectory = g_DataPath + "connectthedots\"
        aSaveFileDia.CheckPathExists = True
        aSaveFileDia.Filter = "dat(*.dat)|*.dat"

        If (aSaveFileDia.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Try
                Dim aStreamWriter As New System.IO.StreamWriter(aSaveFileDia.FileName, False, System.Text.Encoding.UTF8)
                For Each aItem As SpriteClass In m_PosList
                    aStreamWriter.WriteLine(aItem.m_ID.ToString)
                    aStreamWriter.WriteLine(aItem.m_Rect.X)
                    aStreamWriter.WriteLine(aItem.m_Rect.Y)
                Next
                aStreamWriter.Close()
                aStreamWriter.Dispose()
                aStreamWriter = Nothing

            Catch ex As Exception
                MsgBox("Internal Error. SavePositions: " + ex.Message, MsgBoxStyle.Critical, g_Title)
            End Try
        End If
        aSaveFileDia.Dispose()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        ' The print button is checked first and ends the click, so printing is never judged as a
        ' dot click. The interface is hidden only while printing.
        If (m_PrintBtn.IsUnder(e.X, e.Y, False)) Then
            ToogleInterface(False)
            PrintForm()
            ToogleInterface(True)
            Exit Sub
        End If

        For i As Integer = 0 To m_PosList.Count - 1
            Dim aItem As SpriteClass = m_PosList.Item(i)
            ' Only the first dot under the cursor in list order is judged, because the loop exits
            ' after it.
            If (aItem.IsUnder(e.X, e.Y, False)) Then
                ' For example, with m_NextIndex at 2, clicking dot 3 plays the wrong sound and
                ' leaves m_NextIndex at 2.
                If (aItem.m_ID = m_NextIndex) Then
                    ConnectToDot(aItem)
                    m_NextIndex += 1
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Exit For
            End If
        Next

        ' Checked on every click. After the last dot (m_NextIndex equals Count), the picture is
        ' made visible and AnimTimer fires once after 1.5 s.
        If (m_NextIndex > m_LastIndex) Then
            m_Image.m_bVisible = True

            AnimTimer.Tag = 0
            AnimTimer.Interval = 1500
            AnimTimer.Start()
        End If

        Me.Refresh()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectToDot(ByRef aDot As SpriteClass)
        aDot.PlaySpeech()
        ' m_bActive marks the dot for the finished-line pass in Paint, and m_LastPos makes it the
        ' start of the rubber band.
        aDot.m_bActive = True
        m_LastPos = aDot
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ShowImage()
        ' Called from AnimTimer_Tick. Clearing m_LastPos and m_bDrawLines removes the rubber band,
        ' the dots and the lines from the next paint.
        m_LastPos = Nothing
        m_bDrawLines = False
        Me.Refresh()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        ToogleCommonInterface(isVisible)
        ' The main frame and save button stay hidden whatever isVisible is, so restoring the
        ' interface after printing does not bring them back.
        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False

        Me.Refresh()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        For Each aItem As SpriteClass In m_PosList
            If (aItem.IsUnder(e.X, e.Y, False)) Then
                Me.Cursor = Cursors.Hand
            End If
        Next

        ' Once a dot is connected, every mouse move repaints so the rubber-band line follows the
        ' cursor.
        If (Not (m_LastPos Is Nothing)) Then
            Me.Refresh()
        End If
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub AnimTimer_Tick(sender As Object, e As EventArgs) Handles AnimTimer.Tick
        ' Stopped first so the tick runs only once. It ends the reveal and hands over to
        ' NewGameTimer, with Tag 2, after 500 ms.
        AnimTimer.Stop()
        ShowImage()
        NewGameTimer.Interval = 500
        NewGameTimer.Tag = 2
        NewGameTimer.Start()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ConnectTheDots_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False)
        m_Image.Draw(e.Graphics, False)

        If (m_bDrawLines = True) Then
            If (m_PosList.Count > 0) Then
                ' No rubber band is drawn while AnimTimer runs, that is, during the 1.5 s reveal
                ' after the last dot.
                If (AnimTimer.Enabled = False) Then
                    If ((Not (m_LastPos Is Nothing)) AndAlso (m_LastPos.m_bActive = True)) Then
                        ' MousePosition is in screen coordinates; the line is drawn in the form's.
                        Dim aMouse As Point = Me.PointToClient(MousePosition)
                        e.Graphics.DrawLine(m_ActiveOuterPen, m_LastPos.GetMiddleX(), m_LastPos.GetMiddleY(), aMouse.X, aMouse.Y)
                        e.Graphics.DrawLine(m_ActiveInnerPen, m_LastPos.GetMiddleX(), m_LastPos.GetMiddleY(), aMouse.X, aMouse.Y)
                    End If
                End If

                Dim aLast As SpriteClass = Nothing

                For i As Integer = 0 To m_PosList.Count - 1 Step 1
                    Dim aItem As SpriteClass = m_PosList.Item(i)
                    If ((Not aLast Is Nothing) AndAlso (aItem.m_bActive = True)) Then
                        e.Graphics.DrawLine(m_DoneOuterPen, aLast.GetMiddleX(), aLast.GetMiddleY(), aItem.GetMiddleX(), aItem.GetMiddleY())
                        e.Graphics.DrawLine(m_DoneInnerPen, aLast.GetMiddleX(), aLast.GetMiddleY(), aItem.GetMiddleX(), aItem.GetMiddleY())
                    End If
                    aLast = aItem
                Next
            End If

            ' Dots and their labels are drawn after all the lines, so no line covers them.
            For Each aItem As SpriteClass In m_PosList
                aItem.Draw(e.Graphics, False)
                aItem.DrawString(e.Graphics, False)
            Next
        End If

        ' The common frame and buttons are drawn last, over the game, even after the reveal.
        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)
    End Sub


End Class
