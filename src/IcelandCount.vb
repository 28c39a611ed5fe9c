''' <summary>
''' Runs a counting round in which one to nine animated copies of a randomly chosen item sit on a
''' centred three-by-three grid, and the player clicks the interface number equal to how many there
''' are. NewGame chooses the count by level and the item folder. It gives each sprite the frame on
''' which its splash plays, plus a speech clip: the item's name for the first sprite and its running
''' count for the rest. A correct click starts AnimTimer at Tag 0, which animates the sprites one at
''' a time, playing the splash and then each sprite's speech. It then shows the mascot and starts
''' NewGameTimer.
''' </summary>
Public Class IcelandCount
    Inherits GameBaseForm

    Private m_Images As New List(Of SpriteClass)
    ''' <summary>
    ''' Nine cells in row-major order, filled once by SetupForm and indexed by NewGame.
    ''' </summary>
    Private m_ImagePos As New List(Of Rectangle)

    Private m_BgColor As Color = Color.LightBlue
    Private m_NumPerRow As Integer = 3
    Private m_FrameTime As Integer = 150

    ''' <summary>
    ''' Opened once in LoadSfx, replayed for every splash and closed on dispose.
    ''' </summary>
    Private m_SplashSound As New MMedia
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "numbers"
        m_GameName = "icelandcount"

    End Sub
    Private Sub CountTheImage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        LoadGfx()
        LoadSfx()

        SetupForm()

        NewGame()

    End Sub
    Private Sub LoadGfx()

        m_Background.Load(AppPath() & "gfx\icelandcount\background.png", g_WPerc, g_HPerc, Me)
        LoadInterfaceNumbers()
        LoadMascotAnim("speecha")

    End Sub
    Private Sub LoadSfx()
        m_SplashSound.OpenMedia(AppPath() & "sfx\icelandcount\splash.wav")

    End Sub
    Private Sub CountTheImage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        AnimTimer.Stop()
        CleanUpSpriteList(m_Images)
        m_SplashSound.CloseMedia()

    End Sub
    Private Sub SetupForm()

        SetupCommonInterface(Me)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID))
        ToogleCommonExtras(g_Profile.m_Star(GetMixID), True)

        m_Background.SetRect(Me.ClientRectangle)

        ' Cells are a third of 65% of the client size, and aStartX centres the three columns; for
        ' a 1200x600 client, cells are 260x130, columns start at x 210, 470 and 730, and rows at y
        ' 60, 190 and 320.
        Dim aHeight As Integer = Me.ClientRectangle.Height * 0.65 / m_NumPerRow
        Dim aWidth As Integer = Me.ClientRectangle.Width * 0.65 / m_NumPerRow
        Dim aStartX As Integer = Me.ClientRectangle.Width * 0.5 - aWidth * m_NumPerRow * 0.5
        Dim aStartY As Integer = Me.ClientRectangle.Height * 0.1
        For i As Integer = 1 To 9


            Dim aRect As New Rectangle(aStartX, aStartY, aWidth, aHeight)
            m_ImagePos.Add(aRect)
            aStartX += aWidth
            If i = 3 Or i = 6 Then
                aStartY += aHeight

                aStartX = Me.ClientRectangle.Width * 0.5 - aWidth * m_NumPerRow * 0.5
            End If
        Next

    End Sub
    Public Overrides Sub NewGame()
        CleanUpSpriteList(m_Images)

        ' Random's upper bound is exclusive, hence the +1; this 1–9 default stands for levels
        ' other than 0, 1 and 2.
        Dim aNumber As Integer = m_Rnd.Next(1, 9 + 1)

        If g_Profile.m_Level(GetMixID) = 0 Then
            aNumber = m_Rnd.Next(1, 4 + 1)
        End If
        If g_Profile.m_Level(GetMixID) = 1 Then
            aNumber = m_Rnd.Next(1, 6 + 1)
        End If
        If g_Profile.m_Level(GetMixID) = 2 Then
            aNumber = m_Rnd.Next(1, 9 + 1)
        End If

        ' Picks one of four item folders; aSplashFrames holds, for each item, the frame on which
        ' the splash sound plays.
        Dim aItem As Integer = m_Rnd.Next(1, 4 + 1)
        Dim aItemFolder As String = "item" & aItem.ToString
        Dim aPath As String = AppPath() & "gfx\icelandcount\" & aItemFolder & "\"
        Dim aSplashFrames() As Integer = {5, 2, 5, 3}
        Dim aOffSet As Integer = 0
        ' Counts below seven fit in two rows, so they start at cell 3 and leave the top row empty;
        ' for example, 5 items use cells 3–7, while 7 or more start at cell 0.
        If aNumber < 7 Then
            aOffSet = 3
        End If
        For i As Integer = 0 To aNumber - 1


            Dim aImage As New SpriteClass

            aImage.LoadFiles(aPath, "item*", Me, 200)
            aImage.PlaceInRect(m_ImagePos(aOffSet + i))
            aImage.m_ID = i
            aImage.m_bActive = True
            ' m_Data(0) carries the splash frame that AnimTimer_Tick compares against GetFrame.
            aImage.m_Data(0) = aSplashFrames(aItem - 1)

            ' Because the sprites finish animating in order, their clips play as the item name
            ' followed by 2, 3 and so on, counting the items aloud.
            If i = 0 Then
                aImage.LoadSpeech(g_SpeechPath & "icelandcount\" & aItemFolder & ".wav")
            Else
                aImage.LoadSpeech(g_SpeechPath & "numbers\" & (i + 1).ToString & ".wav")
            End If
            m_Images.Add(aImage)
        Next

        m_Mascot.m_bVisible = False
        Me.Refresh()

    End Sub
    Private Sub CountTheImage_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        For Each aImage As SpriteClass In m_Images
            If aImage.IsUnder(e.X, e.Y) Then
                aImage.PlaySpeech()
                Exit Sub
            End If
        Next
        For Each aNumber As SpriteClass In m_InterfaceNumbers
            If aNumber.IsUnder(e.X, e.Y) Then
                If aNumber.m_ID = m_Images.Count Then
                    m_CorrectSnd.PlayMedia()
                    AnimTimer.Interval = m_FrameTime
                    ' Tag 0 makes the animation start again from the first active sprite.
                    AnimTimer.Tag = 0
                    AnimTimer.Start()
                    Exit Sub
                Else
                    m_WrongSnd.PlayMedia()
                End If
            End If
        Next
    End Sub
    Private Sub CountTheImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Me.Cursor = Cursors.Default
        For Each aNumber As SpriteClass In m_InterfaceNumbers
            ' Only the cursor changes here; the number sprites' frames are not switched.
            If aNumber.IsUnder(e.X, e.Y) Then


                Me.Cursor = Cursors.Hand
            End If
        Next

    End Sub
    Private Sub CountTheImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics)

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)


        For Each aImage As SpriteClass In m_Images
            aImage.Draw(e.Graphics)
        Next

    End Sub
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick

        ' Step 0 repeats on every tick until no sprite is active, then moves to step 1.
        Select Case AnimTimer.Tag

            Case 0
                For Each aImage As SpriteClass In m_Images
                    If aImage.m_bActive Then
                        ' While NextFrame(False) returns True the sprite keeps animating. Once it
                        ' returns False the sprite speaks and is deactivated, so the next tick
                        ' moves to the next sprite; Exit Sub limits each tick to the first active
                        ' sprite.
                        If aImage.NextFrame(False) Then
                            ' The splash plays on the stage frame taken from aSplashFrames.
                            If aImage.GetFrame = aImage.m_Data(0) Then
                                m_SplashSound.PlayMedia()
                            End If
                        Else
                            aImage.PlaySpeech()
                            aImage.m_bActive = False
                        End If
                        Exit Sub
                    End If
                Next
                ' Reached only once every sprite is inactive; a 750 ms pause comes before the
                ' final step.
                AnimTimer.Interval = 750
                AnimTimer.Tag = 1

            Case 1
                ' The final step shows the mascot, stops the timer and hands the next round over
                ' to NewGameTimer.
                m_Mascot.m_bVisible = True
                AnimTimer.Stop()
                NewGameTimer.Start()

        End Select

    End Sub
End Class
