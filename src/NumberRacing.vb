''' <summary>
''' Runs a matching game in which four cars, each carrying a number, drive left to right toward a
''' gate, and the player must click the interface number that matches the leading car still showing
''' its number before that car reaches the gate. NewGame builds the cars and their number sprites, a
''' 10 ms update timer drives UpdateLogic to move them and detect crashes or arrivals, and correct
''' clicks advance the target through SetNext. m_Cars and m_Numbers are parallel lists with the same
''' indexes, and each car's m_Data(0) stores its index. A crash or an empty road stops the update
''' timer and starts NewGameTimer.
''' </summary>
Public Class NumberRacing
    Inherits GameBaseForm

  ''' <summary>
  ''' Number of cars, and so of number sprites, that each NewGame creates.
  ''' </summary>
  Private Const NUM_CARS As Integer = 4
  Private m_Cars As New List(Of SpriteClass)
  Private m_Numbers As New List(Of SpriteClass)
  Private m_OpeningBlock As New SpriteClass
  Private m_OpenBottomBlock As New SpriteClass
  Private m_ClosedBlock As New SpriteClass

  Private m_UpdateTimer As New Timer
  ''' <summary>
  ''' Reentrancy flags set to 1 while UpdateLogic or the Paint handler runs, so a nested tick or
  ''' paint returns at once.
  ''' </summary>
  Private m_InTick As Integer = 0
  Private m_InDraw As Integer = 0

  ''' <summary>
  ''' The number the player must click next and the index of the car carrying it; both are -1 when
  ''' no car still shows a number.
  ''' </summary>
  Private m_CurrentNum As Integer = -1
  Private m_CurrentCar As Integer = -1
  ''' <summary>
  ''' Value given to every car's m_XMov; SetSpeed resets it by level, and each correct click raises
  ''' it by 5%.
  ''' </summary>
  Private m_Speed As Integer = 200
  Private m_NumSpeech As New MMedia
  Private m_CrashSound As New MMedia
  Private m_EngineSound As New MMedia

  Public Sub New()
    m_GameBaseName = "numbers"
    m_GameName = "numberracing"
  End Sub

    Private Sub NumberRacing_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddHandler m_UpdateTimer.Tick, AddressOf Me.UpdateTimer_Tick
        m_UpdateTimer.Interval = 10

        ' Tag 0 makes NewGame give the first engine sound a 3000 interval instead of 100.
        Me.AnimTimer.Tag = 0
        LoadGfx()
        LoadSfx()
        SetupForm()
        SetSpeed()
        NewGame()

    End Sub

    Private Sub LoadGfx()
        Me.m_Background.Load(AppPath() + "gfx\numberracing\background.png", g_WPerc, g_HPerc, Me)

        Me.m_OpeningBlock.Load(AppPath() + "gfx\numberracing\opening0.png", g_WPerc, g_HPerc, Me)
        Me.m_OpeningBlock.Load(AppPath() + "gfx\numberracing\opening1.png", g_WPerc, g_HPerc, Me)
        Me.m_OpeningBlock.Load(AppPath() + "gfx\numberracing\opening2.png", g_WPerc, g_HPerc, Me)

        Me.m_OpenBottomBlock.Load(AppPath() + "gfx\numberracing\openbottom0.png", g_WPerc, g_HPerc, Me)

        Me.m_ClosedBlock.Load(AppPath() + "gfx\numberracing\closed0.png", g_WPerc, g_HPerc, Me)
        Me.m_ClosedBlock.Load(AppPath() + "gfx\numberracing\closed1.png", g_WPerc, g_HPerc, Me)

        ' The opening gate plays its three frames without restarting, while the two-frame closed
        ' gate loops.
        Me.m_OpeningBlock.m_RestartAnim = False
        Me.m_ClosedBlock.m_LoopAnim = True

        LoadInterfaceNumbers()
        LoadMascotAnim("speecha")
    End Sub

    ''' <summary>
    ''' m_NumSpeech is not opened here; SayNumber opens each number's file when it is needed.
    ''' </summary>
    Private Sub LoadSfx()
        m_CrashSound.OpenMedia(AppPath() + "sfx\numberracing\crash.wav")
        m_EngineSound.OpenMedia(AppPath() + "sfx\numberracing\engine.wav")
    End Sub

    ''' <summary>
    ''' Detaches the tick handler before disposing of the timer, then releases all sprites and
    ''' media.
    ''' </summary>
    Private Sub NumberRacing_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        RemoveHandler m_UpdateTimer.Tick, AddressOf UpdateTimer_Tick
        m_UpdateTimer.Dispose()
        Me.AnimTimer.Stop()
        Me.m_Background.CleanUp()
        Me.m_OpeningBlock.CleanUp()
        Me.m_OpenBottomBlock.CleanUp()
        Me.m_ClosedBlock.CleanUp()

        CleanUpSpriteList(m_Cars)
        CleanUpSpriteList(m_Numbers)
        m_NumSpeech.CloseMedia()
        m_CrashSound.CloseMedia()
        m_EngineSound.CloseMedia()
    End Sub

    Private Sub SetupForm()

        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(Me.GetMixID()),
                            g_Profile.m_NextBtn(Me.GetMixID()), False, False)

        ToogleCommonExtras(g_Profile.m_Star(Me.GetMixID()),
                           g_Profile.m_Mascot(Me.GetMixID()))
        ' All three gate sprites share one scaled position, so they stack into a single gate.
        m_OpeningBlock.SetPos(CInt(g_WPerc * 1295), CInt(g_HPerc * 230))
        m_OpenBottomBlock.SetPos(CInt(g_WPerc * 1295), CInt(g_HPerc * 230))
        m_ClosedBlock.SetPos(CInt(g_WPerc * 1295), CInt(g_HPerc * 230))

        Dim tsc As SpriteClass
        For Each tsc In m_InterfaceNumbers
            ' Interface number buttons sit at 82% of the client height, below both car lanes.
            tsc.m_Rect.Y = Me.ClientRectangle.Height * 0.82
        Next

    End Sub

    Public Overrides Sub NewGame()
        Dim x As Integer
        Dim numcars As Integer
        Dim nr As Integer
        Dim s As SpriteClass
        Dim num As SpriteClass
        Dim i As Integer
        Dim num_types As Integer

        CleanUpSpriteList(m_Cars)
        CleanUpSpriteList(m_Numbers)

        ' The closed gate's loop runs from the start but stays hidden until a crash shows it.
        m_ClosedBlock.StartAnim(400, Me)

        m_OpeningBlock.m_bVisible = True
        m_OpeningBlock.SetFrame(0, True)
        m_OpenBottomBlock.m_bVisible = True
        m_ClosedBlock.m_bVisible = False

        ' Level 0 draws numbers 1 to 4, level 1 draws 1 to 6, and level 2 or any other value draws
        ' 1 to 9, because Next excludes its upper bound.
        num_types = 9
        If g_Profile.m_Level(Me.GetMixID()) = 0 Then num_types = 4
        If g_Profile.m_Level(Me.GetMixID()) = 1 Then num_types = 6
        If g_Profile.m_Level(Me.GetMixID()) = 2 Then num_types = 9

        ' The first car starts at x = 0, and each later one starts further left by a random 1.5 to
        ' 2 car widths, so index 0 leads. For a car 100 pixels wide, the second starts between
        ' -150 and -199.
        x = 0
        For i = 0 To NUM_CARS - 1
            s = New SpriteClass
            num = New SpriteClass
            nr = m_Rnd.Next(1, 3)
            s.Load(AppPath() + "gfx\numberracing\car0.png", g_WPerc, g_HPerc, Me)
            s.Load(AppPath() + "gfx\numberracing\car1.png", g_WPerc, g_HPerc, Me)
            s.SetHeight(CInt(s.m_OrigH * g_HPerc), True)

            ' m_Speed is not reset here, so speed gained from correct clicks carries into the next
            ' round until a crash calls SetSpeed.
            s.m_XMov = m_Speed
            s.m_HideAfterAnim = True
            s.m_Data(0) = i

            ' Each car takes one of two lanes at random, at 48% or 55% of the client height.
            If (m_Rnd.Next(0, 2) = 0) Then
                s.SetPos(x, CInt(Me.ClientRectangle.Height * 0.48))
            Else
                s.SetPos(x, CInt(Me.ClientRectangle.Height * 0.55))
            End If
            x -= m_Rnd.Next(CInt(s.m_Rect.Width * 1.5), CInt(s.m_Rect.Width * 2))

            s.m_ID = m_Rnd.Next(1, num_types + 1)
            num.Load(AppPath() + "gfx\numbers\numberracing\" + CStr(s.m_ID) + ".png", g_WPerc, g_HPerc, Me)

            ' The number sprite starts off screen to the right until UpdateLogic moves it onto its
            ' car.
            num.SetPos(CInt(Me.ClientRectangle.Width * 1.1), 0)

            m_Numbers.Add(num)
            m_Cars.Add(s)

        Next

        SetNext()

        Me.Refresh()
        m_UpdateTimer.Start()

        AnimTimer.Interval = 100

        If AnimTimer.Tag = 0 Then
            AnimTimer.Interval = 3000
        End If

        AnimTimer.Start()

    End Sub

    Private Sub UpdateLogic()
        Dim x As Integer
        Dim noCarOnScreen As Boolean = True
        Dim crashed As Boolean = False
        Dim i As Integer

        For x = 0 To m_Cars.Count - 1

            m_Cars(x).Update()
            ' Only visible cars whose right edge has reached m_ISideWidth are moved on screen. If
            ' none qualify, noCarOnScreen stays True and the round ends.
            If (m_Cars(x).m_Rect.Right >= m_ISideWidth) AndAlso (m_Cars(x).m_bVisible) Then
                noCarOnScreen = False
                ' A car whose number is still visible crashes once its right edge passes 30% into
                ' the gate; answering in time hides the number and lets the car through.
                If m_Cars(x).m_Rect.Right > _
                    m_ClosedBlock.m_Rect.X + m_ClosedBlock.m_Rect.Width * 0.3 AndAlso _
                   m_Numbers(x).m_bVisible Then

                    m_OpeningBlock.m_bVisible = False
                    m_OpenBottomBlock.m_bVisible = False
                    m_ClosedBlock.m_bVisible = True
                    m_CrashSound.PlayMedia(False, False)
                    crashed = True

                    ' A crash resets the speed to the level's base value, freezes every car and
                    ' hides all numbers.
                    m_Speed = SetSpeed()
                    For i = 0 To m_Cars.Count - 1
                        m_Cars(i).m_XMov = 0
                        m_Numbers(i).m_bVisible = False
                    Next

                    ' The crashed car switches to its second image.
                    m_Cars(x).SetFrame(1, True)

                    Exit For
                Else
                    ' Once a car's left edge passes 60% of the opening gate's width, it is stopped
                    ' and hidden, so it no longer keeps noCarOnScreen False.
                    If (m_Cars(x).m_Rect.X > _
                        m_OpeningBlock.m_Rect.X + _
                        m_OpeningBlock.m_Rect.Width * 0.6) Then

                        ' If the next car still carries its number, the opening gate is rewound to
                        ' its first frame so the next correct click can animate it again.
                        If (x + 1 < m_Numbers.Count AndAlso _
                            m_Numbers(x + 1).m_bVisible) Then _
                                m_OpeningBlock.SetFrame(0, True)

                        m_Cars(x).m_XMov = 0
                        m_Cars(x).m_bVisible = False
                    End If
                End If

                ' Pins the number at 31% across and 36% down its car, so it moves with the car.
                m_Numbers(x).SetPos(CInt(m_Cars(x).m_Rect.X + _
                                    m_Cars(x).m_Rect.Width * 0.31),
                                    CInt(m_Cars(x).m_Rect.Y + _
                                    m_Cars(x).m_Rect.Height * 0.36))

                m_Cars(x).Invalidate()
            End If
        Next

        ' A finished round restarts after 1 second and a crash after 4 seconds. A crash always
        ' sets noCarOnScreen to False, so it takes the 4-second branch.
        If noCarOnScreen Then
            Me.NewGameTimer.Interval = 1000
            Me.NewGameTimer.Tag = 0
        Else
            Me.NewGameTimer.Interval = 4000
            Me.NewGameTimer.Tag = 3
        End If

        ' The update timer stops on either outcome; otherwise the cars keep moving on the next
        ' tick.
        If noCarOnScreen Or crashed Then
            m_UpdateTimer.Stop()
            Me.NewGameTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Stores and returns the level's base speed: 80, 110 and 140 for levels 0 to 2, and 200 for
    ''' any other level.
    ''' </summary>
    Private Function SetSpeed() As Integer
        m_Speed = 200
        If g_Profile.m_Level(Me.GetMixID()) = 0 Then m_Speed = 80
        If g_Profile.m_Level(Me.GetMixID()) = 1 Then m_Speed = 110
        If g_Profile.m_Level(Me.GetMixID()) = 2 Then m_Speed = 140

        Return m_Speed
    End Function

    ''' <summary>
    ''' Scans in list order, which matches front-to-back order given NewGame's placement, so the
    ''' target is the leading car that still shows a number.
    ''' </summary>
    Private Sub SetNext()
        Dim i As Integer

        m_CurrentNum = -1
        m_CurrentCar = -1
        For i = 0 To m_Numbers.Count - 1
            If (m_Numbers(i).m_bVisible) Then
                m_CurrentNum = m_Cars(i).m_ID
                m_CurrentCar = m_Cars(i).m_Data(0)
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Plays the spoken file for the current number from the language's speech folder, and does
    ''' nothing when no target is set.
    ''' </summary>
    Private Sub SayNumber()
        If (m_CurrentNum = -1) Then Exit Sub
        m_NumSpeech.OpenMedia(Language.g_SpeechPath + "numbers\" + CStr(m_CurrentNum) + ".wav")
        m_NumSpeech.PlayMedia(False, False)
    End Sub

    Private Sub NumberRacing_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim sp As SpriteClass, s As SpriteClass

        For Each sp In m_InterfaceNumbers
            If sp.IsUnder(e.X, e.Y, False) = True Then
                ' Only the first interface number under the pointer is checked; a mismatch plays
                ' m_WrongSnd and changes nothing else.
                If sp.m_ID = m_CurrentNum Then
                    If (m_OpeningBlock.m_bVisible) Then
                        m_OpeningBlock.StartAnim(300, Me)
                    End If

                    SayNumber()
                    ' The Integer speed is multiplied and rounded back: 80 becomes 84, then 88
                    ' (from 88.2).
                    m_Speed *= 1.05
                    For Each s In m_Cars
                        s.m_XMov = m_Speed
                    Next
                    ' Hiding this number lets its car pass the gate, and SetNext then picks the
                    ' next visible one.
                    m_Numbers.Item(m_CurrentCar).m_bVisible = False
                    SetNext()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The guard skips any tick that arrives while UpdateLogic is still running.
    ''' </summary>
    Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        If (m_InTick = 1) Then Exit Sub
        m_InTick = 1

        UpdateLogic()

        m_InTick = 0
    End Sub


    '/////////////////////////////////////////////////////////////////////

    Private Sub AnimTimer_Tick(ByVal s As Object, ByVal e As EventArgs) Handles AnimTimer.Tick
        ' After the first delay, the interval becomes the engine sound's Length() plus 500, so the
        ' sound replays on that cycle.
        AnimTimer.Interval = CInt(m_EngineSound.Length() + 500)
        m_EngineSound.PlayMedia(False, False)
    End Sub

    '/////////////////////////////////////////////////////////////////////

    Private Sub NumberRacing_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim x As Integer

        ' Drawing order puts cars and numbers above the opening gate but below the bottom and
        ' closed gate layers, with the shared frame and buttons on top.
        If (m_InDraw <> 0) Then Exit Sub
        m_InDraw = 1

        Me.m_Background.Draw(e.Graphics, False)
        Me.m_OpeningBlock.Draw(e.Graphics, False)

        For x = 0 To m_Cars.Count - 1
            m_Cars(x).Draw(e.Graphics, False)
            m_Numbers(x).Draw(e.Graphics, False)
        Next

        Me.m_OpenBottomBlock.Draw(e.Graphics, False)
        Me.m_ClosedBlock.Draw(e.Graphics, False)

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)

        m_InDraw = 0

    End Sub

End Class
