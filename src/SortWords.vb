''' <summary>
''' Runs a word-sorting game in which three bird sprites, each labelled with a word from the level
''' list, start in a lower row and must be dragged into an upper row of slots in alphabetical order.
''' Load fixes the setup order: word list and letter path, then graphics, sound, slot layout and
''' finally NewGame, which draws the words and gives each bird the index of its word in the sorted
''' list. Clicks pick up and drop a bird, and MouseMove keeps the held bird centred on the cursor.
''' PlacedBirdAt decides whether a drop is allowed, and IsGameOver checks whether every bird sits in
''' its ranked slot. A win starts AnimTimer, whose two-step Tag state opens the door and sets the
''' birds flying through MoveTimer while the correct sound plays, then hands over to NewGameTimer.
''' </summary>
Public Class SortWords
    Inherits GameBaseForm

#Region "Constants"
#End Region

#Region "Variables"
    Private m_WordData As WordDataClass
    Private m_Words As New List(Of String)
    Private m_Birds As New List(Of SpriteClass)
    Private m_HelpLetters As New List(Of SpriteClass)
    Private m_Door As New SpriteClass
    Private m_TopOpening As New SpriteClass
    ''' <summary>
    ''' The bird currently following the mouse; Nothing means the next click picks a bird rather
    ''' than drops one.
    ''' </summary>
    Private m_PickedBird As SpriteClass = Nothing
    ''' <summary>
    ''' Upper limit for the flight animation: once the first bird rises above this Y, all birds turn
    ''' back downwards.
    ''' </summary>
    Private m_BirdTopY As Integer
    ''' <summary>
    ''' Upper slots, one per bird, in left-to-right order; slot k is the target for the bird whose
    ''' word ranks k in the sorted list.
    ''' </summary>
    Private m_UpperPos As New List(Of Rectangle)
    Private m_LowerPos As New List(Of Rectangle)
    Private m_PlaceSnd As New MMedia
    ''' <summary>
    ''' Drives the win flight separately from AnimTimer; its handler is attached in Load and
    ''' detached on dispose.
    ''' </summary>
    Private m_MoveTimer As New Timer
#End Region

#Region "Constructor & Destructor"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "words"
        m_GameName = "sortwords"
    End Sub

    Private Sub SortWords_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Both timers are stopped before sprites and sound are released, so no tick runs against
        ' cleaned-up objects.
        AnimTimer.Stop()
        m_MoveTimer.Stop()
        RemoveHandler m_MoveTimer.Tick, AddressOf MoveTimer_Tick
        CleanUpSpriteList(m_Birds)
        CleanUpSpriteList(m_HelpLetters)
        m_Door.CleanUp()
        m_TopOpening.CleanUp()
        m_PlaceSnd.CloseMedia()
    End Sub
#End Region

#Region "Methods"
    Private Sub SortWords_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Animation timer setup
        AddHandler m_MoveTimer.Tick, AddressOf MoveTimer_Tick

        ' The order matters: SetupForm reads the bird and background sizes that LoadGfx sets, and
        ' NewGame needs the slot lists SetupForm builds and the word list loaded here.
        LoadLevelWordList(True)
        SetLetterPath(g_Profile.m_Capital(GetMixID))
        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        Dim i As Integer
        Dim bird As SpriteClass
        Dim j As Integer

        BackColor = Color.Black

        m_Background.Load(AppPath() + "gfx\sortwords\background.png", g_WPerc, g_HPerc, Me)

        m_Door.Load(AppPath() + "gfx\sortwords\door0.png", g_WPerc, g_HPerc, Me)
        ' The door gets two frames: frame 0 is shown during play and frame 1 once the words are
        ' sorted.
        m_Door.Load(AppPath() + "gfx\sortwords\door1.png", g_WPerc, g_HPerc, Me)
        m_TopOpening.Load(AppPath() + "gfx\sortwords\topopening.png", g_WPerc, g_HPerc, Me)

        For i = 1 To 3
            bird = New SpriteClass()
            For j = 0 To 5
                ' Each bird gets six animation frames, bird0 to bird5, played while it flies.
                bird.Load(AppPath() + "gfx\sortwords\bird" + j.ToString + ".png", g_WPerc, g_HPerc, Me)
            Next
            m_Birds.Add(bird)
        Next

        LoadMascotAnim("speecha")
    End Sub

    Private Sub LoadSfx()
        m_PlaceSnd.OpenMedia(AppPath() + "sfx\sortwords\move.wav")
    End Sub

    Private Sub SetupForm()
        Dim i As Integer
        Dim origLettW As Integer
        Dim origLettH As Integer
        Dim upperStart As Integer
        Dim lowerStart As Integer
        Dim upperY As Integer
        Dim scaleW As Single
        Dim scaleH As Single

        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID))
        ToogleCommonExtras(False)

        m_Background.SetRect(ClientRectangle)

        ' Scale factors between the stretched background and its source image, applied to the door
        ' and top opening so they keep their place on the background art.
        scaleH = CSng(m_Background.m_Rect.Height / m_Background.m_OrigH)
        scaleW = CSng(m_Background.m_Rect.Width / m_Background.m_OrigW)

        m_Door.SetRect(New RectangleF(Point.Empty, New SizeF(m_Door.m_OrigW * scaleW, m_Door.m_OrigH * scaleH)))
        m_TopOpening.SetRect(New RectangleF(Point.Empty, New SizeF(m_TopOpening.m_OrigW * scaleW, m_TopOpening.m_OrigH * scaleH)))

        ' Slots start at 22% of the width and step by 1.15 bird widths; for a 1000-pixel-wide
        ' client and 200-pixel birds the X positions are 220, 450 and 680.
        upperStart = CInt(Me.ClientRectangle.Width * 0.22)
        lowerStart = CInt((Me.ClientRectangle.Width * 0.22) * ClientRectangle.Width / m_Background.m_Rect.Width)
        origLettW = CInt(m_Birds(0).m_Rect.Width)
        origLettH = CInt(m_Birds(0).m_Rect.Height)
        upperY = CInt(ClientRectangle.Height * 0.14)

        Dim posY As Integer = CInt(ClientRectangle.Height * 0.65)

        For i = 0 To m_Birds.Count - 1
            ' The last lower slot sits 10 scaled pixels lower than the others.
            If (i = m_Birds.Count - 1) Then
                posY = CInt(posY + (10 * g_HPerc))
            End If

            m_UpperPos.Add(New Rectangle(upperStart, upperY, origLettW, origLettH))
            m_LowerPos.Add(New Rectangle(lowerStart, posY, origLettW, origLettH))
            m_Birds(i).SetTextFontSize(40 * g_HPerc)
            ' This ID is provisional; NewGame replaces it with the rank of the bird's word.
            m_Birds(i).m_ID = i
            m_Birds(i).m_RestartAnim = True
            m_Birds(i).m_LoopAnim = True

            upperStart = CInt(upperStart + (origLettW * 1.15))
            lowerStart = CInt(lowerStart + (origLettW * 1.15))
        Next

        m_BirdTopY = CInt(upperY - (30 * g_HPerc))
    End Sub

    Public Overrides Sub NewGame()
        ' Halts any win animation still running before the birds are repositioned, then resets
        ' AnimTimer to step 0 with a short first interval.
        StopMovement()
        AnimTimer.Tag = 0
        AnimTimer.Interval = (100)
        m_MoveTimer.Interval = (200)
        m_Door.SetFrame(0)

        m_Words.Clear()
        Dim i As Integer

        ' One word per bird, taken in the order the word list supplies them.
        For i = 0 To m_Birds.Count - 1
            m_Words.Add(m_WordList.NextWord().word)
        Next

        For i = 0 To m_Birds.Count - 1
            m_Birds(i).SetRect(m_LowerPos(i))
            m_Birds(i).SetText(m_Words(i))
        Next

        ' Sorting gives the target order; each bird's ID becomes the index of its word here, e.g.
        ' pear, apple, kiwi sort to apple, kiwi, pear, so the birds get IDs 2, 0 and 1 and belong
        ' in upper slots 2, 0 and 1.
        m_Words.Sort()

        Dim j As Integer

        For i = 0 To m_Birds.Count - 1
            For j = 0 To m_Words.Count - 1
                If (m_Birds(i).m_Text = m_Words(j)) Then
                    m_Birds(i).m_ID = j
                End If
            Next
        Next

        SetBirdTextPos()
        SetHelpLetters()

        Refresh()
    End Sub

    ''' <summary>
    ''' Builds a hint strip of the alphabet letters from the first letter of the smallest word to
    ''' that of the largest, compared in lower case; m_Words(2) is the last word because there are
    ''' three birds.
    ''' </summary>
    Private Sub SetHelpLetters()
        CleanUpSpriteList(m_HelpLetters)

        For Each item As String In g_Alfabet
            If ((item.ToLower >= m_Words(0).Substring(0, 1).ToLower) And (item.ToLower <= m_Words(2).Substring(0, 1).ToLower)) Then
                Dim letter As New SpriteClass
                letter.SetText(item)
                letter.SetTextBackground(Color.White)
                letter.SetTextBorder(Color.Black, 2)
                m_HelpLetters.Add(letter)
            End If
        Next

        Dim letterSize As Integer = CInt(40 * g_HPerc)
        Dim letterSpacing As Integer = CInt(5 * g_HPerc)
        ' Centres the strip: with g_HPerc 1, four letters take 4×40 + 3×5 = 175 pixels, so on a
        ' 1000-pixel-wide form startX is 500 − 87.5, which CInt rounds to 412.
        Dim startX As Integer = CInt((ClientRectangle.Width * 0.5) - (((letterSize * m_HelpLetters.Count) + (letterSpacing * (m_HelpLetters.Count - 1))) * 0.5))

        For Each letter As SpriteClass In m_HelpLetters
            letter.SetRect(New RectangleF(startX, CSng(ClientRectangle.Height - (letterSize * 1.2)), letterSize, letterSize))
            letter.SetTextFontSize(30 * g_HPerc)
            ' The same letter is set again after the font size changes.
            letter.SetText(letter.m_Text)
            startX += (letterSize + letterSpacing)
        Next
    End Sub

    ''' <summary>
    ''' Keeps each bird's label at its top, 3% down and 30% of the bird's height tall; called after
    ''' every bird move or placement so the label stays with its bird.
    ''' </summary>
    Private Sub SetBirdTextPos()
        For Each bird As SpriteClass In m_Birds
            bird.m_TextRect.Y = CSng(bird.m_Rect.Y + (bird.m_Rect.Height * 0.03))
            bird.m_TextRect.X = bird.m_Rect.X
            bird.m_TextRect.Height = CSng(bird.m_Rect.Height * 0.3)
        Next
    End Sub

    Private Sub SortWords_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Clicks are ignored while the win animation runs.
        If AnimTimer.Enabled Then
            Return
        End If

        If m_PickedBird Is Nothing Then
            For Each bird As SpriteClass In m_Birds
                If bird.IsUnder(e.X, e.Y) Then
                    m_PickedBird = bird
                    Exit For
                End If
            Next
        Else
            ' A drop tries the upper slots first and only then the lower row, so a rejected upper
            ' drop still falls through to the lower check; if neither matches, the bird stays
            ' held.
            If PlacedBirdAt(m_UpperPos, e.X, e.Y) Then
                If IsGameOver() Then
                    AnimTimer.Start()
                End If
            Else
                PlacedBirdAt(m_LowerPos, e.X, e.Y)
            End If
        End If
    End Sub

    Private Function PlacedBirdAt(ByRef aRectList As List(Of Rectangle), ByVal anX As Integer, ByVal anY As Integer) As Boolean
        For Each pos As Rectangle In aRectList
            If pos.Contains(anX, anY) Then
                For Each bird As SpriteClass In m_Birds
                    ' The held bird itself is under the cursor, so it is excluded by ID; any other
                    ' bird in the slot makes the drop fail with the wrong sound.
                    If (bird.m_ID <> m_PickedBird.m_ID) AndAlso bird.IsUnder(anX, anY) Then
                        m_WrongSnd.PlayMedia()
                        Return False
                    End If
                Next

                m_PlaceSnd.PlayMedia()
                ' The bird snaps to the exact slot rectangle, which is what IsGameOver tests
                ' against.
                m_PickedBird.SetRect(pos)
                m_PickedBird = Nothing
                SetBirdTextPos()
                Refresh()
                Return True
            End If
        Next
        Return False
    End Function

    Private Function IsGameOver() As Boolean
        Dim i As Integer

        For Each bird As SpriteClass In m_Birds
            i = bird.m_ID
            ' A bird counts as sorted when it covers the top-left corner of the upper slot
            ' matching its ID.
            If Not bird.IsUnder(m_UpperPos(i).X, m_UpperPos(i).Y) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Sub StopMovement()
        m_CorrectSnd.StopMedia()
        AnimTimer.Stop()
        m_MoveTimer.Stop()
        For Each bird As SpriteClass In m_Birds
            bird.StopAnim()
        Next
    End Sub

    Private Sub SortWords_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If m_PickedBird Is Nothing Then
            Return
        End If

        ' Centres the held bird on the cursor.
        m_PickedBird.SetPos(CInt(e.X - (m_PickedBird.m_Rect.Width * 0.5)), CInt(e.Y - (m_PickedBird.m_Rect.Height * 0.5)))
        SetBirdTextPos()
        m_PickedBird.Invalidate()
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Tag 0 runs on the first tick, 100 ms after a win: it opens the door, starts the birds'
        ' animation and flight, and sets the interval to the correct sound's length so Tag 1 fires
        ' when the sound ends, stopping everything and starting the next round.
        Select Case AnimTimer.Tag
            Case 0
                AnimTimer.Interval = m_CorrectSnd.Length()
                AnimTimer.Tag = 1
                m_Door.SetFrame(1)
                For Each bird As SpriteClass In m_Birds
                    bird.ResetTimer()
                    bird.StartAnim(200, Me)
                    ' Each bird moves left and upward; MoveTimer reverses the vertical direction
                    ' at the bounds.
                    bird.m_XMov = -200
                    bird.m_YMov = -100
                Next
                m_MoveTimer.Start()
                m_CorrectSnd.PlayMedia()
            Case 1
                StopMovement()
                NewGameTimer.Start()
        End Select
    End Sub

    Private Sub MoveTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        For Each bird As SpriteClass In m_Birds
            bird.Update()
        Next

        ' Only the first bird is tested, and all birds share one vertical direction, so they
        ' bounce together between m_BirdTopY and the bottom of the upper row.
        If m_Birds(0).m_Rect.Y < m_BirdTopY Then
            For Each bird As SpriteClass In m_Birds
                bird.m_YMov = +100
            Next
        End If

        If m_Birds(0).m_Rect.Bottom > m_UpperPos(0).Bottom Then
            For Each bird As SpriteClass In m_Birds
                bird.m_YMov = -100
            Next
        End If

        SetBirdTextPos()

        ' Repaints only the top band down to 20 pixels below the upper row, where the flying birds
        ' are.
        Dim rec As New Rectangle(0, 0, ClientRectangle.Width, m_UpperPos(0).Bottom + 20)
        Invalidate(rec)
    End Sub

    Private Sub SortWords_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics)
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing.Drawing2D.SmoothingMode.AntiAlias

        ' Drawing order sets the layering: door behind the birds, hint letters over them, and the
        ' top opening drawn last over both, so flying birds pass behind it.
        m_Door.Draw(e.Graphics)

        For Each bird As SpriteClass In m_Birds
            bird.Draw(e.Graphics)
            bird.DrawString(e.Graphics)
        Next

        For Each letter As SpriteClass In m_HelpLetters
            letter.Draw(e.Graphics, True)
            letter.DrawString(e.Graphics, True)
        Next

        m_TopOpening.Draw(e.Graphics)

        'Draw common main frame
        DrawCommonMainFrame(e.Graphics)
        'Draw common buttons
        DrawCommonButtons(e.Graphics)
    End Sub
#End Region
End Class
