''' <summary>
''' The frame every game shares (GameBaseForm): the win cycle, the level word lists and printing.
''' </summary>
Public Class SharedTests

    ''' <summary>A game as small as can be: the shared frame of the teddy mix, counting its rounds.</summary>
    Private Class Probe
        Inherits GameBaseForm
        ''' <summary>
        ''' Counts the NewGame calls, so the test can check when a new round was started.
        ''' </summary>
        Public m_Rounds As Integer = 0
        Public Sub New()
            m_GameBaseName = "teddy"
            m_GameName = "probe"
        End Sub
        Private Sub Probe_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
            SetupCommonInterface(Me)
            ' The test expects this animation's name as the mascot's m_Text between rounds.
            LoadMascotAnim("boyspeecha")
        End Sub
        Private Sub Probe_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
            DrawCommonMainFrame(e.Graphics)
            DrawCommonButtons(e.Graphics)
        End Sub
        Public Overrides Sub NewGame()
            ' Starts no real round: it only counts.
            m_Rounds += 1
        End Sub
    End Class

    Private Function OpenProbe() As Probe
        Init()
        ' The probe's own folders: its (empty) theme folder and one piece of end music.
        Directory.CreateDirectory(AppPath() & "gfx\probe")
        Directory.CreateDirectory(AppPath() & "music\probe")
        ' Overwriting (True) keeps the copy from failing when the file is left over from an
        ' earlier run.
        File.Copy(AppPath() & "sfx\shared\click.wav", AppPath() & "music\probe\end0.wav", True)
        Return DirectCast(Open(New Probe), Probe)
    End Function

    Private Function Lit(ByVal aForm As GameBaseForm) As Integer
        ' A star counts as lit when its private m_FrameIndex is 1.
        Return aForm.m_StarList.FindAll(Function(s) CInt(Field(s, "m_FrameIndex")) = 1).Count
    End Function

    <Fact>
    Public Sub FiveWinsLightFiveStarsThenRewardEndMusicAndANewRound()
        Dim f As Probe = OpenProbe()
        ' The timer is read from its field, so the test can start it and call its Tick handler
        ' directly.
        Dim lTimer As Timer = Field(f, "_NewGameTimer")
        For lWin As Integer = 1 To 4
            ' A won round starts the timer; it lights a star, then starts the next round.
            lTimer.Start()
            ' The first tick after a win lights one more star.
            f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
            Assert.Equal(lWin, Lit(f))
            ' The second tick starts the next round and stops the timer.
            f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
            Assert.False(lTimer.Enabled)
            Assert.Equal(lWin, f.m_Rounds)
            Assert.Equal("boyspeecha", f.m_Mascot.m_Text)
        Next
        ' The fifth win takes the reward path: a fifth star, then the cheering mascot.
        lTimer.Start()
        f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
        Assert.Equal(5, Lit(f))
        f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
        ' The reward mascot is one of these four animations, with at least two frames and a reward
        ' speech.
        Assert.Contains(f.m_Mascot.m_Text, {"boyarmsup", "boyclap", "boylaugh", "boywow"})
        Assert.True(f.m_Mascot.GetNumFrames() >= 2)
        Assert.Contains("rewardspeech", f.m_Mascot.m_Speech)
        ' The third tick plays the probe's end music, the end0.wav copied in OpenProbe.
        f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
        Assert.EndsWith("end0.wav", f.m_EndMusic.m_Path)
        ' The fourth tick puts out every star and starts round five.
        f.NewGameTimer_Tick(lTimer, EventArgs.Empty)
        Assert.Equal(0, Lit(f))
        Assert.Equal(5, f.m_Rounds)
        Assert.False(lTimer.Enabled)
        f.Close() : f.Dispose()
    End Sub

    <Fact>
    Public Sub LevelWordListFollowsTheLevelAndTheCapitalsSetting()
        Init()
        Dim f As New HalfImage
        Dim lMix As Integer = f.GetMixID()
        Dim lLevel As Integer = g_Profile.m_Level(lMix), lCapital As Integer = g_Profile.m_Capital(lMix)
        ' Word list name expected for each level, from 0 to 3.
        Dim lNames() As String = {"memanimals", "memfood", "memvehicles", "allwords"}
        Try
            For lLevelNow As Integer = 0 To 3
                g_Profile.m_Level(lMix) = lLevelNow
                Assert.True(f.LoadLevelWordList(False))
                Assert.EndsWith(lNames(lLevelNow) & ".dat", f.m_WordList.m_Name)
            Next
            ' After the loop, the level-3 list is loaded. Its first word is "cat" while capitals
            ' are off.
            Assert.Equal("cat", f.m_WordList.GetList()(0).word)
            g_Profile.m_Capital(lMix) = 1
            Assert.True(f.LoadLevelWordList(False))
            ' With capitals on for the mix, both the word and its first letter come back upper
            ' case.
            Assert.Equal("CAT", f.m_WordList.GetList()(0).word)
            Assert.Equal("C", f.m_WordList.GetList()(0).m_Letter(0))
        Finally
            ' The level and capital setting are restored even when an assert fails.
            g_Profile.m_Level(lMix) = lLevel : g_Profile.m_Capital(lMix) = lCapital
            f.Dispose()
        End Try
    End Sub

    ''' <summary>Presses a button with the given text on any open form other than aOwner.</summary>
    Private Shared Function Press(ByVal aOwner As Form, ByVal aText As String) As Boolean
        ' Each form except aOwner is searched depth-first, with an explicit stack of controls.
        For Each lForm As Form In Application.OpenForms
            If lForm IsNot aOwner Then
                Dim lStack As New Stack(Of Control)({lForm})
                While lStack.Count > 0
                    Dim c As Control = lStack.Pop()
                    ' Only the first matching button is clicked, and the search ends there.
                    If TypeOf c Is Button AndAlso c.Text = aText Then DirectCast(c, Button).PerformClick() : Return True
                    For Each lChild As Control In c.Controls : lStack.Push(lChild) : Next
                End While
            End If
        Next
        Return False
    End Function

    <Fact>
    Public Sub PrintWritesAPdfOfTheForm()
        Dim f As Probe = OpenProbe()
        ' The test expects the print to write its PDF into this folder under the user profile.
        Dim lDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(lDir)
        ' Counting the PDFs first means a file left by an earlier run does not count as the new
        ' one.
        Dim lBefore As Integer = Directory.GetFiles(lDir, "*.pdf").Length
        ' The print dialog is modal: a timer on the same message loop answers it with OK.
        Dim lOk As New Timer With {.Interval = 500}
        ' The timer keeps trying every 500 ms until an OK button is found and pressed.
        AddHandler lOk.Tick, Sub() If Press(f, "OK") Then lOk.Stop()
        lOk.Start()
        f.PrintForm()
        lOk.Dispose()
        ' Waits up to 20 s for one more PDF than before.
        Pump(20000, Function() Directory.GetFiles(lDir, "*.pdf").Length > lBefore)
        Assert.True(Directory.GetFiles(lDir, "*.pdf").Length > lBefore, "no PDF in " & lDir)
        f.Close() : f.Dispose()
    End Sub

    <Fact>
    Public Sub LoopingClipReplaysWithoutHoldingTheForm()
        Init()
        Dim lClip As New MMedia
        ' True asks for looping playback.
        lClip.OpenAndPlay(AppPath() & "sfx\shared\click.wav", True)
        Dim lLongest As Double = 0, lPlaysLate As Boolean = False
        Dim lEnd As Date = Now.AddMilliseconds(1500)
        While Now < lEnd
            Dim lStart As Date = Now
            Application.DoEvents()
            ' Records the longest single DoEvents call. A long one would mean playback is holding
            ' the message loop.
            lLongest = Math.Max(lLongest, (Now - lStart).TotalMilliseconds)
            ' The clip counts as replayed only if it is still playing in the last 500 ms of the
            ' 1.5 s window. That is long after one short click has ended.
            If Now > lEnd.AddMilliseconds(-500) AndAlso lClip.IsPlaying() Then lPlaysLate = True
        End While
        lClip.CloseMedia()
        Assert.True(lLongest < 150, "the form was held for " & lLongest & " ms")
        Assert.True(lPlaysLate)
    End Sub

    ''' <summary>A sprite of aFrames empty frames at (100, 100), 100 by 20.</summary>
    Private Function Bar(ByVal aFrames As Integer) As SpriteClass
        Dim s As New SpriteClass
        For i As Integer = 1 To aFrames
            ' Each frame is a blank 100 by 20 bitmap.
            s.AddBitmap(New Bitmap(100, 20), Nothing)
        Next
        s.m_Rect = New RectangleF(100, 100, 100, 20)
        Return s
    End Function

    <Fact>
    Public Sub TurnedSpriteIsHitAndBackedWhereItIsDrawnAndAlignsItsText()
        Dim s As SpriteClass = Bar(1)
        s.SetBackground(Color.Red)
        ' A quarter turn about its centre (150, 110) stands the bar upright, from y 60 to 160.
        s.SetAngle(90, Nothing)
        ' After the turn the bar spans x 140 to 160 and y 60 to 160. (150, 70) lies inside it, and
        ' (190, 110), inside the unturned bar, does not.
        Assert.True(s.IsUnder(150, 70))
        Assert.False(s.IsUnder(190, 110))
        Using lBmp As New Bitmap(300, 300), g As Graphics = Graphics.FromImage(lBmp)
            s.Draw(g)
            ' The red background must be drawn turned as well, since (150, 70) is outside the
            ' unturned bar.
            Assert.Equal(Color.Red.ToArgb(), lBmp.GetPixel(150, 70).ToArgb())
        End Using
        s.SetTextAlignment(StringAlignment.Near, StringAlignment.Far)
        ' The alignment is read back from the sprite's private StringFormat.
        Dim lFormat As StringFormat = Field(s, "m_StringFormat")
        Assert.Equal(StringAlignment.Near, lFormat.Alignment)
        Assert.Equal(StringAlignment.Far, lFormat.LineAlignment)
    End Sub

    <Fact>
    Public Sub AnimationKeepsANewFrameTimeAndTakesShorterSharedFrames()
        Init()
        Dim s As SpriteClass = Bar(3)
        s.m_LoopAnim = True
        s.StartAnim(100, Nothing)
        ' The frame time is changed while the animation already runs.
        s.SetFrameTime(400)
        Pump(600)
        ' After 600 ms of animation the timer still uses the new 400 ms interval.
        Assert.Equal(400, DirectCast(Field(s, "m_Timer"), Timer).Interval)
        s.StopAnim(False)
        s.SetFrame(2)
        ' The shared images have a single frame, so frame 2 does not exist in them.
        s.SetExternalImages(Bar(1), True)
        Using lBmp As New Bitmap(300, 300), g As Graphics = Graphics.FromImage(lBmp)
            s.Draw(g)
        End Using
        ' Drawing with fewer shared frames than the current index brings the frame back to 0.
        Assert.Equal(0, s.GetFrame())
    End Sub

    <Fact>
    Public Sub AnimationSpeaksItsSpeechAtTheThirdFrameButTheMascotsOnlyOnce()
        Dim f = Open(New MatchImage)
        Dim lPanda As SpriteClass = Field(f, "m_Panda")
        Dim lSpeech As MMedia = Field(lPanda, "m_SpeechMedia")
        lPanda.StartAnim(300, f)
        ' The panda's animation must start its speech within 2 s.
        Pump(2000, Function() lSpeech.IsPlaying())
        Assert.True(lSpeech.IsPlaying())
        Done(f)
        ' The mascot's reward speech is played by the form, not by its animation.
        Dim p As Probe = OpenProbe()
        Dim lMascotSpeech As MMedia = Field(p.m_Mascot, "m_SpeechMedia")
        ' The shipped mascot art has two frames: a third lets its animation reach the third frame.
        p.m_Mascot.AddBitmap(New Bitmap(10, 10), p)
        ' Started with the form, just as the panda was.
        p.m_Mascot.StartAnim(100, p)
        Pump(1000, Function() lMascotSpeech.IsPlaying())
        ' Even after 1 s of animation, the mascot's speech is not played.
        Assert.False(lMascotSpeech.IsPlaying())
        Done(p)
    End Sub

End Class
