''' <summary>
''' A picture-counting arithmetic round on a form: two groups of identical word pictures sit either
''' side of a plus or minus sign, followed by an equals sign and a question mark, and the player
''' clicks one of the inherited interface number sprites to give the result. Load reads the word
''' list and graphics, SetupForm computes the layout areas, and NewGame picks the operands and
''' builds the picture sprites inside those areas. A correct click reveals the answer sprite and
''' starts AnimTimer, whose Tag drives a four-step speech sequence that ends by starting
''' NewGameTimer. m_CorrectNum, m_WordData and the AnimTimer state are shared between the click
''' handler, the timer and NewGame.
''' </summary>
Public Class CountWithImages : Inherits GameBaseForm
    ''' <summary>
    ''' Current round's word, replaced in each NewGame; its image, speech, plural and sfx fields
    ''' drive both the pictures and the audio sequence.
    ''' </summary>
    Private m_WordData As WordDataClass
    ''' <summary>
    ''' Both areas are computed once in SetupForm and are later split into a 3x3 grid by
    ''' CreatePositions.
    ''' </summary>
    Private m_LeftArea As New RectangleF
    Private m_RightArea As New RectangleF

    Private m_LeftImages As List(Of SpriteClass) = New List(Of SpriteClass)
    Private m_RightImages As List(Of SpriteClass) = New List(Of SpriteClass)

    Private m_Plus As SpriteClass = New SpriteClass
    Private m_Minus As SpriteClass = New SpriteClass
    Private m_Equal As SpriteClass = New SpriteClass
    Private m_Question As SpriteClass = New SpriteClass
    Private m_AnsNumber As SpriteClass = New SpriteClass
    ''' <summary>
    ''' Selects which operator sprite is shown; m_CorrectNum is compared against the m_ID of the
    ''' clicked number sprite.
    ''' </summary>
    Private m_IsAddition As Boolean = True
    Private m_CorrectNum As Integer

    Private m_BgColor As Color = Color.LightBlue
    ''' <summary>
    ''' Divisor for both the width and the height of an area, so each grid cell is a third of the
    ''' area in each direction.
    ''' </summary>
    Private m_NumPerRow As Integer = 3
    Private m_FrameTime As Integer = 150

    ''' <summary>
    ''' Three separate players let the number, the word sound and the word speech each be closed and
    ''' reopened on their own.
    ''' </summary>
    Private m_NumberSpeech As MMedia = New MMedia
    Private m_WordSpeech As MMedia = New MMedia
    Private m_WordSfx As MMedia = New MMedia

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "numbers"
        m_GameName = "countwithimages"
    End Sub

#Region "Load/Cleanup"
    ''' <summary>
    ''' Order matters: the word list must exist before NewGame calls NextWord, and SetupForm must
    ''' fill m_LeftArea, m_RightArea and m_Question.m_Rect before NewGame places sprites against
    ''' them.
    ''' </summary>
    Private Sub CountWithImages_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadLevelWordList(True)
        CommonLangList.SetLetterPath(CommonModule.g_Profile.m_Capital(GetMixID) <> 0)
        LoadGfx()
        LoadSfx()

        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()

        ' m_Rnd.Next(0, 6) excludes 6, so one of six backgrounds, numbered 0 to 5, is chosen.
        m_Background.Load(CommonModule.AppPath & "gfx\backgrounds\numbermix" & m_Rnd.Next(0, 6) & ".png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
        LoadInterfaceNumbers()

        m_Plus.Load(CommonModule.AppPath & "gfx\countwithimages\plus.png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
        m_Minus.Load(CommonModule.AppPath & "gfx\countwithimages\minus.png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
        m_Equal.Load(CommonModule.AppPath & "gfx\countwithimages\equal.png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
        m_Question.Load(CommonModule.AppPath & "gfx\countwithimages\question.png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)

        LoadMascotAnim("speecha")
    End Sub
    Private Sub LoadSfx()

    End Sub

    ''' <summary>
    ''' The timer is stopped first so that no later tick plays media that the calls below close.
    ''' </summary>
    Private Sub CountWithImages_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        AnimTimer.Stop()

        CommonModule.CleanUpSpriteList(m_LeftImages)
        CommonModule.CleanUpSpriteList(m_RightImages)
        m_Plus.CleanUp()
        m_Minus.CleanUp()
        m_Equal.CleanUp()
        m_Question.CleanUp()
        m_AnsNumber.CleanUp()

        m_NumberSpeech.CloseMedia()
        m_WordSpeech.CloseMedia()
        m_WordSfx.CloseMedia()
    End Sub
#End Region

#Region "Setup"
    Private Sub SetupForm()

        Dim aSpriteHeight As Integer
        Dim aSideWidth As Integer
        Dim aRect As RectangleF
        Dim aWidth As Integer
        Dim aTop As Integer

        SetupCommonInterface(Me)
        ' Profile flags are stored per mix ID; any nonzero value turns the feature on.
        ToogleCommonButtons((CommonModule.g_Profile.m_GameStopBtn(GetMixID) <> 0), (CommonModule.g_Profile.m_NextBtn(GetMixID) <> 0), False)
        ToogleCommonExtras((CommonModule.g_Profile.m_Star(GetMixID) <> 0), (CommonModule.g_Profile.m_Mascot(GetMixID) <> 0))

        m_Background.SetRect(Me.ClientRectangle)

        m_Question.SetHeight(m_Question.m_OrigH * 0.77 * CommonModule.g_HPerc, True)
        m_Plus.SetHeight(100.0F * CommonModule.g_HPerc, True)
        m_Minus.SetHeight(100.0F * CommonModule.g_HPerc, True)
        m_Equal.SetHeight(110.0F * CommonModule.g_HPerc, True)
        m_Question.SetHeight(160.0F * CommonModule.g_HPerc, True)

        aWidth = m_Plus.m_Rect.Width
        ' Example: client width 1000, m_ISideWidth 50 and operator width 100 give (1000 - 100 -
        ' 300) * 0.5 = 300 for each picture area.
        aSideWidth = (Me.ClientRectangle.Width - (m_ISideWidth * 2) - (aWidth * 3)) * 0.5
        ' Picture areas take 60% of the height left between the top and bottom interface bars;
        ' aTop centres them vertically, then lifts them by m_ILowHeight.
        aSpriteHeight = (Me.ClientRectangle.Height - m_ILowHeight - m_ITopHeight) * 0.6
        aTop = (Me.ClientRectangle.Height * 0.5) - (aSpriteHeight * 0.5) - m_ILowHeight

        ' Layout runs left to right from 11% of the width: left area, operator slot, right area,
        ' equals slot, with each step advancing aRect.X by the width just used.
        aRect = New RectangleF(Me.ClientRectangle.Width * 0.11, aTop, aSideWidth, aSpriteHeight)
        m_LeftArea = aRect
        aRect.X += aSideWidth
        aRect.Width = aWidth
        m_Plus.CenterRect(aRect)
        m_Minus.CenterRect(aRect)
        aRect.X += aWidth
        aRect.Width = aSideWidth
        m_RightArea = aRect
        aRect.X += aSideWidth
        aRect.Width = aWidth
        m_Equal.CenterRect(aRect)

        ' The question mark is set 0.3 operator widths further right than the plain slot spacing.
        aRect.X += aWidth * 1.3
        aRect.Width = aWidth
        m_Question.CenterRect(aRect)
    End Sub

    Public Overrides Sub SetupMascot()
        ' Mascot is 22% of the form height, its top at 75% of the height, and it is right-aligned
        ' with a 50-pixel margin scaled by g_WPerc.
        m_Mascot.SetHeight(Me.ClientRectangle.Height * 0.22, True)
        m_Mascot.m_Rect.Y = (Me.ClientRectangle.Height * 0.75)
        m_Mascot.m_Rect.X = Me.ClientRectangle.Width - m_Mascot.m_Rect.Width - (50.0F * CommonModule.g_WPerc)
    End Sub

    Public Overrides Sub NewGame()
        Dim aRange As Integer
        Dim aNum1 As Integer
        Dim aNum2 As Integer

        ' Resets the answer sequence: Tag 0 is its first step, and the 1 ms interval makes that
        ' step run almost at once after a correct click starts the timer.
        AnimTimer.Stop()
        AnimTimer.Tag = 0
        AnimTimer.Interval = 1

        m_WordData = m_WordList.NextWord

        ' Level 0 limits numbers to 4, level 1 to 6, level 2 and any other level to 9.
        aRange = 9
        If (CommonModule.g_Profile.m_Level(GetMixID) = 0) Then aRange = 4
        If (CommonModule.g_Profile.m_Level(GetMixID) = 1) Then aRange = 6
        If (CommonModule.g_Profile.m_Level(GetMixID) = 2) Then aRange = 9

        m_IsAddition = True
        ' Subtraction is possible only from level 2 up, with a 50% chance per round.
        If (CommonModule.g_Profile.m_Level(GetMixID) > 1) Then
            If (m_Rnd.Next(0, 2) <> 0) Then m_IsAddition = False
        End If

        m_Plus.m_bVisible = False
        m_Minus.m_bVisible = False
        m_Question.m_bVisible = True

        ' Rejection loop: both operands are drawn from 1 to aRange until the result also lies in 1
        ' to aRange. Example at level 0 with addition: 3 + 2 = 5 is rejected, 1 + 3 = 4 is kept.
        ' For subtraction aNum1 must exceed aNum2. This keeps each count handed to CreatePositions
        ' within its cases 1 to 9.
        Do
            aNum1 = m_Rnd.Next(1, aRange + 1)
            aNum2 = m_Rnd.Next(1, aRange + 1)
            If (m_IsAddition) Then
                m_CorrectNum = aNum1 + aNum2
            Else
                m_CorrectNum = aNum1 - aNum2
            End If
        Loop While (m_CorrectNum <= 0 Or m_CorrectNum > aRange)

        If (m_IsAddition) Then m_Plus.m_bVisible = True Else m_Minus.m_bVisible = True
        ' Sprites of the previous round are released before the lists are refilled.
        CommonModule.CleanUpSpriteList(m_LeftImages)
        CommonModule.CleanUpSpriteList(m_RightImages)

        CreateImages(m_LeftImages, m_LeftArea, aNum1)
        CreateImages(m_RightImages, m_RightArea, aNum2)

        m_AnsNumber.CleanUp()
        ' Answer image is chosen by m_CorrectNum, scaled to 70% of its original height, centred on
        ' the question mark and kept hidden until a correct click.
        m_AnsNumber.Load(CommonModule.AppPath & "gfx\numbers\large\" & m_CorrectNum & "b.png", CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
        m_AnsNumber.SetHeight(m_AnsNumber.m_OrigH * 0.7 * CommonModule.g_HPerc, True)
        m_AnsNumber.CenterRect(m_Question.m_Rect)

        m_AnsNumber.m_bVisible = False

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Builds aNumber sprites from the current word's image, numbered 1 to aNumber, and places each
    ''' in the matching rectangle from CreatePositions, which must return at least aNumber
    ''' rectangles.
    ''' </summary>
    Public Sub CreateImages(ByRef anImageList As List(Of SpriteClass), ByRef anArea As RectangleF, ByVal aNumber As Integer)
        Dim aRectList As List(Of Rectangle) = New List(Of Rectangle)
        Dim aSpriteObj As SpriteClass

        aRectList = CreatePositions(anArea, aNumber)

        For x As Integer = 1 To aNumber
            aSpriteObj = New SpriteClass
            aSpriteObj.Load(CommonModule.AppPath() & "gfx\images\" & m_WordData.imageStr, CommonModule.g_WPerc, CommonModule.g_HPerc, Me)
            aSpriteObj.m_ID = x
            aSpriteObj.m_Speech = m_WordData.speech
            aSpriteObj.m_Speech = Language.g_SpeechPath & aSpriteObj.m_Speech
            aSpriteObj.PlaceInRect(aRectList(x - 1), 0, True)
            anImageList.Add(aSpriteObj)
        Next
    End Sub
    ''' <summary>
    ''' Lays a 3x3 grid over the area, then returns a dice-like pattern of cells for the count.
    ''' Example: a 300x240 area gives 100x80 cells, with the centre cell, index 4, at (left + 100,
    ''' top + 80). Rectangle takes integers, so fractional positions and sizes become whole pixels.
    ''' A count outside 1 to 9 returns an empty list.
    ''' </summary>
    Private Function CreatePositions(ByVal anAreaRect As RectangleF, ByVal aNumber As Integer) As List(Of Rectangle)
        Dim aWidth As Single = anAreaRect.Width / m_NumPerRow
        Dim aheight As Single = anAreaRect.Height / m_NumPerRow

        Dim aLeft As Single = anAreaRect.Left
        Dim aTop As Single = anAreaRect.Top

        Dim aSpriteRect As Rectangle
        Dim aRectList As List(Of Rectangle) = New List(Of Rectangle)

        For x As Integer = 1 To 9
            aSpriteRect = New Rectangle(aLeft, aTop, aWidth, aheight)
            aRectList.Add(aSpriteRect)

            aLeft += aWidth
            ' After the third and sixth cells, the next row starts back at the left edge.
            If (x = 3 Or x = 6) Then
                aTop += aheight
                aLeft = anAreaRect.Left
            End If
        Next

        Dim aResults As List(Of Rectangle) = New List(Of Rectangle)

        Dim aRect As Rectangle

        ' Offsets below use the whole-pixel cell size stored in the first rectangle.
        aWidth = aRectList(0).Width
        aheight = aRectList(0).Height

        Select Case aNumber
            Case 1
                aResults.Add(aRectList(4))
            Case 2
                ' Two pictures: cells 0 and 4 shifted half a cell right and down, forming a
                ' diagonal pair around the grid centre.
                aResults.Add(New Rectangle(aRectList(0).X + aWidth * 0.5, aRectList(0).Y + aheight * 0.5, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(4).X + aWidth * 0.5, aRectList(4).Y + aheight * 0.5, aWidth, aheight))
            Case 3
                aResults.Add(aRectList(0))
                aResults.Add(aRectList(4))
                aResults.Add(aRectList(8))
            Case 4
                ' Four pictures form a 2x2 block from cells 0, 1, 3 and 4, nudged right and down
                ' so the block sits nearer the middle.
                aResults.Add(New Rectangle(aRectList(0).X + aWidth * 0.3, aRectList(0).Y + aheight * 0.25, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(1).X + aWidth * 0.6, aRectList(1).Y + aheight * 0.25, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(3).X + aWidth * 0.3, aRectList(3).Y + aheight * 0.75, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(4).X + aWidth * 0.6, aRectList(4).Y + aheight * 0.75, aWidth, aheight))
            Case 5
                aResults.Add(aRectList(0))
                aResults.Add(aRectList(2))
                aResults.Add(aRectList(4))
                aResults.Add(aRectList(6))
                aResults.Add(aRectList(8))
            Case 6
                ' Six pictures: two rows of three, pushed down a quarter and three quarters of a
                ' cell so the pair of rows is centred vertically.
                aResults.Add(New Rectangle(aRectList(0).X, aRectList(0).Y + aheight * 0.25, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(1).X, aRectList(1).Y + aheight * 0.25, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(2).X, aRectList(2).Y + aheight * 0.25, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(3).X, aRectList(3).Y + aheight * 0.75, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(4).X, aRectList(4).Y + aheight * 0.75, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(5).X, aRectList(5).Y + aheight * 0.75, aWidth, aheight))
            Case 7
                aResults.Add(aRectList(0))
                aResults.Add(aRectList(1))
                aResults.Add(aRectList(2))
                aResults.Add(aRectList(4))
                aResults.Add(aRectList(6))
                aResults.Add(aRectList(7))
                aResults.Add(aRectList(8))
            Case 8
                aResults.Add(aRectList(0))
                aResults.Add(aRectList(1))
                aResults.Add(aRectList(2))
                ' Eight pictures: full top and bottom rows, plus two middle pictures pulled half a
                ' cell in from the sides, both using the Y of cell 3.
                aResults.Add(New Rectangle(aRectList(3).X + aWidth * 0.5, aRectList(3).Y, aWidth, aheight))
                aResults.Add(New Rectangle(aRectList(5).X - aWidth * 0.5, aRectList(3).Y, aWidth, aheight))
                aResults.Add(aRectList(6))
                aResults.Add(aRectList(7))
                aResults.Add(aRectList(8))
            Case 9
                Return aRectList
        End Select

        Return aResults
    End Function

#End Region

#Region "User Input"
    Private Sub CountWithImages_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the form.
        If (e.KeyCode = Windows.Forms.Keys.Escape) Then Me.Close()
    End Sub

    Private Sub CountWithImages_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Clicks are ignored while the answer sequence is running.
        If (AnimTimer.Enabled) Then Exit Sub
        For Each aSprite As SpriteClass In m_InterfaceNumbers
            If (aSprite.IsUnder(e.X, e.Y)) Then
                ' Interface number sprites carry their numeric value in m_ID.
                If (aSprite.m_ID = m_CorrectNum) Then
                    m_CorrectSnd.PlayMedia()
                    m_Question.m_bVisible = False
                    m_AnsNumber.m_bVisible = True
                    Me.Refresh()
                    ' Speech is opened before the timer starts so that step 0 can read its Length.
                    LoadNumberSpeech(aSprite.m_ID)
                    AnimTimer.Start()
                Else
                    m_WrongSnd.PlayMedia()
                End If

                ' Only the first number sprite under the pointer is handled.
                Exit Sub
            End If
        Next
    End Sub

    Private Sub CountWithImages_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        For Each aSprite As SpriteClass In m_InterfaceNumbers
            ' Every number sprite is reset to frame 0, then the one under the pointer switches to
            ' its hover frame 1.
            aSprite.SetFrame(0)
            If (aSprite.IsUnder(e.X, e.Y)) Then
                aSprite.SetFrame(1)
                Me.Cursor = Cursors.Hand
            End If
        Next
    End Sub

#End Region

#Region "Speech"
    Private Sub LoadNumberSpeech(ByVal aNumber As Integer)
        Dim aPath As String
        ' A count of 1 uses the singular speech folder, with the file named from the word's plural
        ' field in lower case; other counts use the numbers folder.
        If (aNumber = 1) Then
            aPath = Language.g_SpeechPath & "singular\" & m_WordData.plural.ToLower & ".wav"
        Else
            aPath = Language.g_SpeechPath & "numbers\" & aNumber.ToString & ".wav"
        End If

        m_NumberSpeech.CloseMedia()
        m_NumberSpeech.OpenMedia(aPath)
    End Sub

    Private Sub LoadWordSfx()
        Dim aPath As String = CommonModule.AppPath() & "sfx\images\" & m_WordData.sfx
        m_WordSfx.CloseMedia()
        m_WordSfx.OpenMedia(aPath)
    End Sub

#End Region

#Region "Game Flow"
    ''' <summary>
    ''' Sequence driven by Tag: 0 shows the answer's second frame and speaks the number; 1 plays the
    ''' word sound; 2 speaks the word; 3 stops and hands over to NewGameTimer. Each interval is the
    ''' clip Length plus a pause of 500, 300 or 2000 ms, so the next step waits for the clip to
    ''' finish.
    ''' </summary>
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        Select Case (AnimTimer.Tag)
            Case 0
                m_AnsNumber.SetFrame(1)
                AnimTimer.Interval = m_NumberSpeech.Length + 500
                m_NumberSpeech.PlayMedia()
                AnimTimer.Tag = 1
            Case 1
                LoadWordSfx()
                AnimTimer.Interval = m_WordSfx.Length + 300
                m_WordSfx.PlayMedia()
                AnimTimer.Tag = 2
            Case 2
                Dim aPath As String = Language.g_SpeechPath & m_WordData.speech
                ' For answers above 1 the plural recording is used, for example "x.wav" becomes
                ' "x2.wav".
                If (m_CorrectNum > 1) Then aPath = aPath.Replace(".wav", "2.wav")
                m_WordSpeech.CloseMedia()
                m_WordSpeech.OpenMedia(aPath)
                AnimTimer.Interval = m_WordSpeech.Length + 2000
                m_WordSpeech.PlayMedia()
                AnimTimer.Tag = 3
            Case 3
                AnimTimer.Stop()
                ' NewGameTimer carries the result of NextStar in its Tag.
                NewGameTimer.Tag = NextStar()
                NewGameTimer.Start()
        End Select
    End Sub

#End Region

#Region "Drawing"
    ''' <summary>
    ''' Drawing runs back to front: background, frame, buttons, number sprites, then the equation
    ''' from left to right, with the answer number drawn last over the question mark's slot.
    ''' </summary>
    Private Sub CountWithImages_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        m_Background.Draw(e.Graphics)
        DrawCommonMainFrame(e.Graphics)

        DrawCommonButtons(e.Graphics)

        For Each aSprite As SpriteClass In m_InterfaceNumbers
            aSprite.Draw(e.Graphics)
        Next

        For Each aSprite As SpriteClass In m_LeftImages
            aSprite.Draw(e.Graphics)
        Next
        m_Plus.Draw(e.Graphics)
        m_Minus.Draw(e.Graphics)
        For Each aSprite As SpriteClass In m_RightImages
            aSprite.Draw(e.Graphics)
        Next
        m_Equal.Draw(e.Graphics)
        m_Question.Draw(e.Graphics)
        m_AnsNumber.Draw(e.Graphics)
    End Sub

#End Region
End Class
