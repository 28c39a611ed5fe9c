' Runs a picture-and-word game on a themed background, with a 3-column grid of word tiles when
' m_GameType is 0. In that mode NewGame builds and shuffles the tiles, and SpeechTimer_Tick
' repeatedly speaks m_CurrentWord. A click on the matching active tile deactivates it and moves to
' the next word, while a click on any other tile plays the wrong sound. When no active tile
' remains, or on any click in other game types, StartAnim plays the theme animation and sound.
' AnimTimer_Tick then starts NewGameTimer with Tag 3. m_InLoad, AnimTimer and NewGameTimer gate
' clicks so that input is ignored while a game is loading or an animation is running.
Imports System.Drawing.Drawing2D.SmoothingMode
Public Class WhoIsThere
    Inherits earlyyearsmix.GameBaseForm
    Private m_Words As New List(Of SpriteClass) 'Sprites for the WORDs
    ''' <summary>
    ''' Default only; in game type 0 NewGame replaces it with 6, 9 or 12 depending on the profile
    ''' level.
    ''' </summary>
    Private m_NumImages As Integer = 4
    ''' <summary>
    ''' Always the first active sprite in m_Words order, or Nothing once every tile has been
    ''' matched.
    ''' </summary>
    Private m_CurrentWord As SpriteClass = Nothing 'The current img to identify
    Private m_LastAnim As String = ""
    Private m_Anim As New SpriteClass 'Animation
    Private m_AnimStringList As New List(Of String)
    Private m_AnimSndList As New List(Of String)
    Private m_AnimIndex As Integer = -1
    ''' <summary>
    ''' True while NewGame rebuilds the tiles and assets; MouseClick returns immediately while it is
    ''' set.
    ''' </summary>
    Private m_InLoad As Boolean = False
    Private m_AnimSnd As New MMedia
    ''' <summary>
    ''' Speaks the current word again on each tick. Its Tag is 0 until the first game has added the
    ''' help speech length to the first delay.
    ''' </summary>
    Private m_SpeechTimer As New Timer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "words"
        m_GameName = "whoisthere"
    End Sub
    Private Sub WhoIsThere_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        AddHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
        ' The Tag starts at 0 so that only the first NewGame lengthens the first speech delay;
        ' NewGame then sets it to 1.
        m_SpeechTimer.Tag = 0
        If m_GameType = 0 Then
            'See if we have a viewable help speech
            m_HelpSpeech.OpenMedia(g_SpeechPath & "help\listenandpoint.wav")
            m_GameName = "listenandpoint"
        End If
        Me.BackColor = Color.Black
        'Load the words
        LoadLevelWordList(True)
        ' The letter path follows the profile's capital-letters flag for this mix; any nonzero
        ' value counts as on.
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()) <> 0)
        SetupForm()
        NewGame()
    End Sub
    Private Sub WhoIsThere_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' The timer is stopped and unhooked before the sprites are cleaned up, so a late tick
        ' cannot speak from a disposed m_CurrentWord.
        m_SpeechTimer.Stop()
        RemoveHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
        CleanUpSpriteList(m_Words)
        m_WordList.CleanUp()
        m_Anim.CleanUp()
        m_AnimSnd.CloseMedia()
    End Sub
    Private Sub SetupForm()

        SetupCommonInterface(Me, False)
        ' The stop and next buttons are shown according to per-mix profile flags.
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0, g_Profile.m_NextBtn(GetMixID) <> 0, False, False)
        ToogleCommonExtras(False, False)
    End Sub
    ''' <summary>
    ''' Rebuilds the board for a new round. In game type 0 it lays out the tiles, shuffles them and
    ''' picks the first word. In every type it then loads the next theme, its animation and its
    ''' sound, and in type 0 it starts the speech timer.
    ''' </summary>
    Public Overrides Sub NewGame()
        Dim ImageCounts() As Integer
        Dim MaxCols As Integer
        Dim XC As Integer
        Dim Spr As SpriteClass
        Dim SprRect As Rectangle
        Dim Wrd As WordDataClass
        Dim aRect As Rectangle
        Dim C As Integer

        Me.Cursor = Cursors.WaitCursor
        m_InLoad = True
        'Clean up
        CleanUpSpriteList(m_Words)
        'Are we running the level with the words??      
        If m_GameType = 0 Then
            ' Fallback count if the level is not 0 to 3.
            m_NumImages = 12

            ImageCounts = {6, 9, 12}
            If g_Profile.m_Level(GetMixID) = 0 Then
                m_NumImages = ImageCounts(0)
            End If
            If g_Profile.m_Level(GetMixID) = 1 Then
                m_NumImages = ImageCounts(1)
            End If
            If g_Profile.m_Level(GetMixID) = 2 Then
                m_NumImages = ImageCounts(2)
            End If
            If g_Profile.m_Level(GetMixID) = 3 Then
                ' Next(0, 3) returns 0, 1 or 2, so level 3 picks 6, 9 or 12 tiles at random.
                m_NumImages = ImageCounts(m_Rnd.Next(0, 3))
            End If
            XC = 0
            MaxCols = 3
            aRect = Me.ClientRectangle()
            ' Three columns, each leaving a 2 pixel gap; for example, a width of 900 gives 300 - 2
            ' = 298.
            Dim W As Integer = (aRect.Width / 3.0) - 2
            aRect = Me.ClientRectangle()
            ' Rows equal m_NumImages / 3. For example, 9 tiles on a 600 high client give 600 / 3 -
            ' 2 = 198, and 6 tiles give 600 / 2 - 2 = 298.
            Dim H As Integer = (aRect.Height / (m_NumImages / 3.0)) - 2
            Dim X As Integer = 0
            Dim Y As Integer = 0
            For C = 1 To m_NumImages
                SprRect = New Rectangle(X, Y, W, H)
                Wrd = m_WordList.NextWord()
                Spr = New SpriteClass()
                CommonLangList.LoadWordImage(Wrd, Me, Spr)
                Spr.SetRect(SprRect)
                Spr.SetTextFontSize(60 * g_HPerc)
                Spr.SetText(Spr.m_Text, True)
                Spr.SetTextColor(Color.White)
                Spr.SetBackground(Color.Black)
                Spr.SetBorder(Color.White, 3)
                Spr.m_bTextVisible = True
                Spr.m_bActive = True
                ' At levels 2 and 3 m_bVisible is cleared. At levels 0 and 1 the image is shrunk,
                ' and both image and text are moved up by 12% of the tile height times g_HPerc.
                If g_Profile.m_Level(GetMixID) > 1 Then
                    Spr.m_bVisible = False
                Else
                    Spr.SetImageHeight(30)
                    ' Puts the image's bottom edge 3 * g_HPerc above the bottom of the tile.
                    Spr.m_ImgY = Spr.m_Rect.Height - Spr.m_ImageRect.Height - 3 * g_HPerc
                    Spr.m_TextRect.Y -= H * 0.12 * g_HPerc
                    Spr.m_ImgY = Spr.m_ImgY - H * 0.12 * g_HPerc
                End If
                m_Words.Add(Spr)
                ' Tiles step W + 1 across; after every third tile X returns to 0 and Y steps H + 1
                ' down. For example, W = 298 gives X = 0, 299 and 598.
                X = X + (W + 1)
                XC += 1
                If XC = MaxCols Then
                    XC = 0
                    Y = Y + (H + 1)
                    X = 0
                End If
            Next
            ' Each tile's rectangle was fixed before the shuffle, so shuffling changes only the
            ' order in which NextWord asks for the words, not where the tiles appear.
            ShuffleList(m_Words)
            NextWord()
        End If

        ' NextTheme must run before LoadAnimGfx and LoadAnimSound, because both read m_ThemePath
        ' and m_ThemeName.
        NextTheme()
        LoadAnimGfx()
        LoadAnimSound()
        If m_GameType = 0 Then
            m_SpeechTimer.Interval = 1000
            ' Only the first game waits m_HelpSpeech.Length() beyond the 1000 ms, so the first
            ' word is not spoken over the help speech; later games start after 1000 ms.
            If m_SpeechTimer.Tag = 0 Then
                m_SpeechTimer.Interval += m_HelpSpeech.Length()
                m_SpeechTimer.Tag = 1
            End If
            m_SpeechTimer.Start()
        End If
        ' Pending input is dispatched here while m_InLoad is still True, so clicks queued during
        ' loading are discarded by MouseClick.
        System.Windows.Forms.Application.DoEvents()
        m_InLoad = False
        Me.Cursor = Cursors.Default
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Scans m_Words in its shuffled order and takes the first active sprite. It returns False,
    ''' leaving m_CurrentWord as Nothing, when all tiles have been matched.
    ''' </summary>
    Private Function NextWord() As Boolean
        Dim Spr As SpriteClass

        m_CurrentWord = Nothing
        For Each Spr In m_Words
            If Spr.m_bActive = True Then
                m_CurrentWord = Spr
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub LoadAnimGfx()
        Dim Path As String
        Dim FN As String
        Dim I As Integer
        'Setup the background gfx
        I = m_ThemePath.LastIndexOf("_")
        FN = m_ThemePath.Substring(0, I) & ".png"
        m_Background.CleanUp()
        m_Background.Load(FN, g_WPerc, g_HPerc, Me)
        m_Background.CenterRect(Me.ClientRectangle)
        'Setup animation
        Path = AppPath() & "gfx\whoisthere\" & m_ThemeName & "\"
        m_Anim.CleanUp()
        m_Anim.m_bVisible = False
        m_Anim.m_ID = 0
        m_Anim.LoadFiles(m_ThemePath, m_ThemeName & "*.png", Me, 250)
        m_Anim.SetHeight(m_Anim.m_OrigH * g_HPerc, True)
        m_Anim.CenterRect(Me.ClientRectangle)
        ' The table position is unscaled. Both axes are multiplied by g_HPerc and offset by the
        ' background origin; for example, closet_bat (235, 113) with g_HPerc 2 and the background
        ' at (100, 0) lands at (570, 226).
        m_Anim.m_Rect.Location = GetAnimLocation(m_ThemeName)
        m_Anim.m_Rect.X = m_Anim.m_Rect.X * g_HPerc
        m_Anim.m_Rect.X += m_Background.m_Rect.X
        m_Anim.m_Rect.Y = m_Anim.m_Rect.Y * g_HPerc
        m_Anim.m_Rect.Y += m_Background.m_Rect.Y
        ' Only a theme name of exactly "castle" shows the animation before StartAnim; every other
        ' theme keeps it hidden until then.
        If m_ThemeName = "castle" Then
            m_Anim.m_bVisible = True
        End If
    End Sub
    Private Sub LoadAnimSound()
        Dim Path As String
        Path = AppPath() & "music\whoisthere\" & m_ThemeName & ".wav"
        m_AnimSnd.OpenMedia(Path)
    End Sub
    ''' <summary>
    ''' Shows m_Anim, plays the theme sound once and starts AnimTimer. If AnimTimer is already
    ''' running it returns, so repeated clicks do not restart the sound.
    ''' </summary>
    Private Sub StartAnim(ByRef anAnim As SpriteClass)
        If AnimTimer.Enabled = True Then
            Exit Sub
        End If
        m_Anim.m_bVisible = True
        m_AnimSnd.PlayMedia(False, False)
        AnimTimer.Start()
    End Sub
    ''' <summary>
    ''' Returns the animation's position in unscaled background coordinates. An unknown name gives
    ''' (0, 0), which after the offset in LoadAnimGfx is the background's top-left corner.
    ''' </summary>
    Private Function GetAnimLocation(ByVal aName As String) As PointF
        If aName = "castle_dragon" Then
            Return New PointF(295, 245)
        ElseIf aName = "castle_king" Then
            Return New PointF(295, 245)
        ElseIf aName = "castle_knight" Then
            Return New PointF(295, 245)
        ElseIf aName = "castle_prince" Then
            Return New PointF(295, 245)
        ElseIf aName = "castle_lady" Then
            Return New PointF(295, 245)

        ElseIf aName = "closet_bat" Then
            Return New PointF(235, 113)
        ElseIf aName = "closet_ghost" Then
            Return New PointF(235, 113)
        ElseIf aName = "closet_parrot" Then
            Return New PointF(240, 122)
        ElseIf aName = "closet_puppy" Then
            Return New PointF(243, 113)
        ElseIf aName = "closet_rat" Then
            Return New PointF(230, 121)
        ElseIf aName = "closet_robot" Then
            Return New PointF(237, 114)

        ElseIf aName = "forest_deer" Then
            Return New PointF(350, 200)
        ElseIf aName = "forest_fox" Then
            Return New PointF(260, 200)
        ElseIf aName = "forest_rabbit" Then
            Return New PointF(345, 190)
        ElseIf aName = "forest_snake" Then
            Return New PointF(230, 465)


        ElseIf aName = "pond_dragonfly" Then
            Return New PointF(275, 45)
        ElseIf aName = "pond_frog" Then
            Return New PointF(285, 290)

        ElseIf aName = "seaworld_dolphin" Then
            Return New PointF(245, 65)
        ElseIf aName = "seaworld_penguin" Then
            Return New PointF(210, 335)
        ElseIf aName = "seaworld_sealion" Then
            Return New PointF(115, 165)
        ElseIf aName = "seaworld_turtle" Then
            Return New PointF(225, 415)

        ElseIf aName = "shipwreck_crab" Then
            Return New PointF(190, 560)
        ElseIf aName = "shipwreck_diver" Then
            Return New PointF(380, 210)
        ElseIf aName = "shipwreck_eel" Then
            Return New PointF(435, 445)
        ElseIf aName = "shipwreck_seahorse" Then
            Return New PointF(325, 200)
        ElseIf aName = "shipwreck_shark" Then
            Return New PointF(110, 280)
        ElseIf aName = "shipwreck_squid" Then
            Return New PointF(575, 245)


        ElseIf aName = "shoe_blackbird" Then
            Return New PointF(580, 65)
        ElseIf aName = "shoe_cat" Then
            Return New PointF(260, 320)
        ElseIf aName = "shoe_hedgehog" Then
            Return New PointF(310, 310)
        ElseIf aName = "shoe_mouse" Then
            Return New PointF(455, 215)

        ElseIf aName = "zoo_elephant" Then
            Return New PointF(680, 255)
        ElseIf aName = "zoo_giraffe" Then
            Return New PointF(495, 280)
        ElseIf aName = "zoo_goat" Then
            Return New PointF(495, 285)
        ElseIf aName = "zoo_horse" Then
            Return New PointF(170, 235)
        ElseIf aName = "zoo_monkey" Then
            Return New PointF(675, 300)
        ElseIf aName = "zoo_ostrich" Then
            Return New PointF(480, 190)
        ElseIf aName = "zoo_zebra" Then
            Return New PointF(150, 225)
        End If

        Return New PointF(0, 0)
    End Function
    Private Sub WhoIsThere_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim Spr As SpriteClass
        Dim B As Boolean
        ' Every active tile is reset to white, and then only the tile under the pointer turns
        ' light green. The form repaints on every mouse move.
        For Each Spr In m_Words
            If Spr.m_bActive = True Then
                Spr.SetTextColor(Color.White)
                B = Spr.IsUnder(e.X, e.Y, True)
                If B = True Then
                    Me.Cursor = Cursors.Hand
                    Spr.SetTextColor(Color.LightGreen)
                End If
            End If
        Next
        Me.Refresh()
    End Sub
    Private Sub WhoIsThere_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        Dim Spr As SpriteClass

        'Make sure we are not running an anim
        If AnimTimer.Enabled = True Or NewGameTimer.Enabled = True Then
            Exit Sub
        End If
        'Make sure we have assets loaded
        If m_InLoad = True Then
            Exit Sub
        End If
        'See if we have clicked the stop or next
        If m_StopBtn.IsUnder(e.X, e.Y, False) = True Then
            Exit Sub 'Was the stop
        End If
        If m_NextBtn.IsUnder(e.X, e.Y, False) = True Then
            Exit Sub 'Was the next
        End If
        If m_GameType = 0 Then
            If m_CurrentWord Is Nothing Then
                Exit Sub
            End If
            For Each Spr In m_Words
                If Spr.IsUnder(e.X, e.Y, True) = True Then
                    ' The match is by text, so a second active tile with the same word as
                    ' m_CurrentWord also counts as correct.
                    If Spr.m_bActive = True And Spr.m_Text = m_CurrentWord.m_Text Then
                        m_CorrectSnd.PlayMedia(False, False)
                        Spr.m_bActive = False
                        Me.Refresh()
                        If NextWord() = True Then
                            m_SpeechTimer.Interval = 1000
                            m_SpeechTimer.Start()
                        Else
                            StartAnim(m_Anim)
                        End If
                    Else
                        m_WrongSnd.PlayMedia(False, False)
                    End If
                    ' Only the first tile found under the point is judged, even if rectangles
                    ' overlap.
                    Exit For
                End If
            Next
        Else
            ' In other game types any click outside the buttons starts the animation.
            StartAnim(m_Anim)
        End If
    End Sub
    Private Sub WhoIsThere_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Then
            ' Space and Enter act as a left click at (0, 0). In game type 0 that judges the
            ' top-left tile, and in other types it starts the animation.
            WhoIsThere_MouseClick(Nothing, New MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 0, 0, 0))
        End If
    End Sub
    Private Sub SpeechTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' After the first, longer delay the word repeats every 6000 ms. MouseClick resets the
        ' interval to 1000 after a correct answer, so the next word follows quickly.
        m_SpeechTimer.Interval = 6000
        If m_CurrentWord IsNot Nothing Then
            m_CurrentWord.PlaySpeech()
        End If
    End Sub
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        If m_Anim Is Nothing Then
            AnimTimer.Stop()
            Exit Sub
        End If
        ' When NextFrame returns False the animation has no more frames. The timer keeps ticking
        ' until the theme sound finishes, and only then hands over to NewGameTimer with Tag 3.
        If m_Anim.NextFrame(False, True) = False Then
            If m_AnimSnd.IsPlaying() = True Then
                Exit Sub
            End If
            AnimTimer.Stop()
            NewGameTimer.Tag = 3
            NewGameTimer.Start()
        End If
    End Sub
    Private Sub WhoIsThere_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim Spr As SpriteClass

        ' Drawing order sets the layering: background, then animation, then active tiles, then the
        ' common buttons on top. Matched tiles are no longer drawn.
        m_Background.Draw(e.Graphics, False)
        m_Anim.Draw(e.Graphics, False)
        If m_GameType = 0 Then
            e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        End If
        For Each Spr In m_Words
            If Spr.m_bActive = True Then
                Spr.Draw(e.Graphics, True)
                Spr.DrawString(e.Graphics, False)
            End If
        Next
        DrawCommonButtons(e.Graphics)
    End Sub

End Class
