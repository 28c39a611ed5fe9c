' Runs a crossword game form in which the player fills a selected word one letter at a time, by
' typing it or by clicking one of six letter tiles, of which only one holds the right letter. Load
' builds the tiles, lays out the board and starts the first puzzle. Clicks choose a cell and its
' word. A correct answer starts the one-shot correct timer, whose tick reveals the letter, plays
' its sound and moves to the next letter. When a word is finished, the speech timer waits for the
' letter sound to end before saying the word. m_IsBusy blocks painting and input while state is
' being rebuilt.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Media

Public Class CrosswordGame
    Inherits GameBaseForm

    ''' <summary>
    ''' Starts True so Paint and input handlers do nothing until Load has finished building the
    ''' board.
    ''' </summary>
    Private m_IsBusy As Boolean = True
    Public m_Cross As New Crossword

    Private m_HelpLetters As New List(Of SpriteClass)
    Private m_CrossSize As String = "large"
    ''' <summary>
    ''' Position in CrossCommon.gCrossFiles of the next puzzle to load; NewGame keeps it between 1
    ''' and the file count.
    ''' </summary>
    Private m_CrossIndex As Integer = 1
    Private m_Speech As New MMedia
    Private m_SpeechString As String
    ''' <summary>
    ''' Delays the reveal after a correct answer; every tick stops it, so it fires once per Start.
    ''' </summary>
    Private m_CorrectTimer As New Timer
    ''' <summary>
    ''' Plays a finished word once the letter sound has ended; its interval is set from that sound's
    ''' length.
    ''' </summary>
    Private m_SpeechTimer As New Timer

    Public Sub New()
        InitializeComponent()
        m_GameBaseName = "words"
        m_GameName = "Crossword"
    End Sub

    ''' <summary>
    ''' Creates the six tile sprites before SetupForm, because SetupForm reads the first tile's text
    ''' size to lay out the row. If the puzzle files fail to load, the form closes before any game
    ''' starts.
    ''' </summary>
    Private Sub CrossForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        AddHandler m_CorrectTimer.Tick, AddressOf CorrectTimer_Tick
        AddHandler m_SpeechTimer.Tick, AddressOf SayWordTimer_Tick

        m_Cross.CreateCrossword(200, 200, m_CrossSize)

        For i As Integer = 0 To 5
            Dim sprite As New SpriteClass
            sprite.SetText("W", New RectangleF(0, 0, 100 * g_HPerc, 100 * g_HPerc), Me)
            sprite.SetTextColor(Color.White)
            sprite.SetTextStroke(New Pen(Color.Black, 2))
            sprite.SetTextBackground(Color.White)
            sprite.SetTextBorder(Color.Black, 2)
            m_HelpLetters.Add(sprite)
        Next

        LoadMascotAnim("speecha")

        'Init the form.
        SetupForm()

        If CrossCommon.LoadCrosses(m_CrossSize, False) = False Then
            Close()
        Else
            CrossCommon.SetupLevel(GetMixID)

            ShuffleCollection(CrossCommon.gCrossFiles)

            NewGame()
        End If

        m_IsBusy = False
    End Sub

    ''' <summary>
    ''' Removes the timer handlers and releases the speech media, crossword and tile sprites when
    ''' the form is destroyed.
    ''' </summary>
    Private Sub CrosswordGame_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RemoveHandler m_CorrectTimer.Tick, AddressOf CorrectTimer_Tick
        RemoveHandler m_SpeechTimer.Tick, AddressOf SayWordTimer_Tick
        m_Speech.CloseMedia()
        m_Cross.CleanUp()
        CleanUpSpriteList(m_HelpLetters)
    End Sub

    ''' <summary>
    ''' Sizes the board to 75% of the client area and centres it horizontally. It then centres the
    ''' row of six tiles at 88% of the height. Example: width 1000, tile width 100, spacing 10 gives
    ''' x = 500 - 300 - 25 = 175, so the tiles start at 175, 285, ... 725 and end at 825, leaving
    ''' 175 on each side.
    ''' </summary>
    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, True)
        ToogleCommonExtras(False, g_Profile.m_Mascot(GetMixID))

        Dim w As Integer = ClientRectangle.Width
        Dim h As Integer = ClientRectangle.Height
        Dim wg As Double = w * 0.75
        Dim hg As Double = h * 0.75

        m_Cross.gUseFrame = False
        m_Cross.gFrameColor = Color.Blue
        m_Cross.gUseFramePattern = False
        m_Cross.gFrameSize = 10
        m_Cross.SetDrawWidth(2)
        m_Cross.ChangeSize(wg, hg)
        m_Cross.Left()
        m_Cross.SetPos(w * 0.5 - m_Cross.gWidth * 0.5, h * 0.07 * g_HPerc)

        'Set the UI to the game
        Me.BackColor = System.Drawing.Color.FromArgb(173, 202, 130)
        m_Cross.gBackColor = Color.FromArgb(225, 233, 249)
        m_Cross.gGridColor = Color.FromArgb(255, 248, 221)

        Dim textWidth As Integer = m_HelpLetters(0).m_TextRect.Width
        Dim textHeight As Integer = m_HelpLetters(0).m_TextRect.Height
        Dim spacing As Integer = textWidth * 0.1
        Dim x As Integer = ClientRectangle.Width * 0.5 - ((textWidth * 6) * 0.5) - ((spacing * 5) * 0.5)
        Dim y As Integer = ClientRectangle.Height * 0.88
        For Each sprite As SpriteClass In m_HelpLetters
            sprite.SetPos(x, y)
            ' Keeps the text rectangle aligned with the sprite so IsTextUnder hit-tests the tile
            ' where it is drawn.
            sprite.m_TextRect.Location = sprite.m_Rect.Location
            x += textWidth + spacing
        Next

        Refresh()
    End Sub

    ''' <summary>
    ''' Loads the puzzle at m_CrossIndex, selects the first word's cell and refreshes the tiles. It
    ''' then advances the index and wraps it from past the count back to 1, so the shuffled puzzles
    ''' repeat in the same order.
    ''' </summary>
    Public Overrides Sub NewGame()
        m_IsBusy = True

        Dim crossFile As String = CrossCommon.gCrossFiles.Item(m_CrossIndex)
        m_Cross.Load(crossFile)
        m_Cross.gGridIndex = m_Cross.NextWordIndex

        SetHelpLetters()

        m_CrossIndex += 1
        If m_CrossIndex > CrossCommon.gCrossFiles.Count Then m_CrossIndex = 1

        m_IsBusy = False
        Refresh()
    End Sub

    ''' <summary>
    ''' Hides tile text when no valid cell is selected, for example -1 after a word is completed.
    ''' Otherwise every tile gets a random alphabet letter that differs from the target letter;
    ''' decoys may repeat one another. One random tile is then overwritten with the target, coloured
    ''' green and marked with m_ID = 1, which MouseDown checks. The loop needs the alphabet to hold
    ''' at least one letter other than the target.
    ''' </summary>
    Private Sub SetHelpLetters()
        Dim letterIndex As Long = m_Cross.gGridIndex
        If letterIndex < 0 Or letterIndex > UBound(m_Cross.gCrossGrid) Then
            For Each sprite As SpriteClass In m_HelpLetters
                sprite.m_bTextVisible = False
            Next
            Exit Sub
        End If

        Dim letter As String = m_Cross.gCrossGrid(letterIndex).letter.ToUpper
        'Now find a letter that is not the same
        For Each sprite As SpriteClass In m_HelpLetters
            Dim bOK As Boolean
            Dim sLetter As String
            Do
                sLetter = Language.g_Alfabet.Item(m_Rnd.Next(0, Language.g_Alfabet.Count)).ToUpper
                bOK = (sLetter <> letter)
            Loop Until bOK
            sprite.SetText(sLetter, False)
            sprite.SetTextColor(Color.White)
            sprite.m_ID = 0
        Next
        Dim correctIndex As Integer = m_Rnd.Next(0, m_HelpLetters.Count)
        m_HelpLetters(correctIndex).SetText(letter, False)
        m_HelpLetters(correctIndex).SetTextColor(Color.Green)
        m_HelpLetters(correctIndex).m_ID = 1
    End Sub

    ''' <summary>
    ''' Hides or shows the game controls around printing. Hiding stores BackColor in ForeColor and
    ''' paints white. Showing restores BackColor from ForeColor, so a False call must come before
    ''' the matching True call. Both directions clear the selection, so typing is ignored until the
    ''' player clicks a cell again.
    ''' </summary>
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        ToogleCommonInterface(isVisible)
        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False

        For Each sprite As SpriteClass In m_HelpLetters
            sprite.m_bVisible = isVisible
        Next
        If isVisible Then
            BackColor = ForeColor
        Else
            ForeColor = BackColor
            BackColor = Color.White
        End If
        m_Cross.gGridIndex = -1
        m_Cross.gHeadIndex = -1
        Refresh()
    End Sub


    ''' <summary>
    ''' Accepts typed letters only while a cell and its word are both selected. The key and the cell
    ''' letter are uppercased before the compare. A match only starts the correct timer; the reveal
    ''' happens on its tick.
    ''' </summary>
    Private Sub CrossForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If (m_IsBusy) Then Exit Sub
        If (m_Cross.gGridIndex = -1 Or m_Cross.gHeadIndex = -1) Then Exit Sub

        Dim letter As Char = UCase(e.KeyChar)
        If Char.IsLetter(letter) = False Then Exit Sub
        If (letter = " ") Then Exit Sub
        If (letter = "") Then Exit Sub
        If letter = UCase(m_Cross.gCrossGrid(m_Cross.gGridIndex).letter) Then
            m_CorrectTimer.Start()
        Else
            m_WrongSnd.PlayMedia(False, False)
        End If
    End Sub

    ''' <summary>
    ''' Handles clicks in priority order: the print button, then the letter tiles, then the grid. A
    ''' click on a tile or the print button never changes the selected cell.
    ''' </summary>
    Private Sub CrossForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        If (m_IsBusy) Then Exit Sub

        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            ToogleInterface(False)
            Me.PrintForm()
            ToogleInterface(True)
            Exit Sub
        End If

        For Each sprite As SpriteClass In m_HelpLetters
            If (sprite.IsTextUnder(e.X, e.Y, True)) Then
                If (sprite.m_ID = 1) Then
                    m_CorrectTimer.Start()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Exit Sub
            End If
        Next

        Dim crIndex As Long = m_Cross.GetCrossIndex(e.X, e.Y)
        If (crIndex = -1) Then Exit Sub

        ' A cell with an empty type is not part of any word, so it cannot be selected.
        If (m_Cross.gCrossGrid(crIndex).type = "") Then
            Exit Sub
        End If

        m_IsBusy = True

        If (e.Button = Windows.Forms.MouseButtons.Left) Then
            m_Cross.gGridIndex = crIndex
            m_Cross.gHeadIndex = -1
            ' headId holds the start cell of each word crossing this cell, or -1 when there is
            ' none; index 0 and index 1 can describe two words.
            Dim headIndex1 As Long = m_Cross.gCrossGrid(crIndex).headId(0)
            Dim headIndex2 As Long = m_Cross.gCrossGrid(crIndex).headId(1)
            If (headIndex1 <> -1) Then
                m_Cross.gHeadIndex = headIndex1
            End If
            If (headIndex2 <> -1) Then
                m_Cross.gHeadIndex = headIndex2
            End If

            'If crIndex exists in both words then check which word to use.
            If (headIndex1 <> -1 And headIndex2 <> -1) Then
                Dim z1 As Integer = m_Cross.gCrossGrid(crIndex).letterIndex(0)
                Dim z2 As Integer = m_Cross.gCrossGrid(crIndex).letterIndex(1)
                If (z1 <= z2) Then
                    m_Cross.gHeadIndex = headIndex1
                Else
                    m_Cross.gHeadIndex = headIndex2
                End If
            End If

            ' Clicking a word's picture cell says the word and jumps the selection to that word's
            ' next letter to fill.
            If (m_Cross.gCrossGrid(crIndex).type = "image") Then
                m_Speech.OpenMedia(Language.g_SpeechPath & m_Cross.gCrossGrid(crIndex).wordSound)
                m_Speech.PlayMedia(False, False)
                m_Cross.gGridIndex = m_Cross.NextLetterIndex
            End If
            If (m_Cross.gCrossGrid(crIndex).type = "letter") Then
                m_Cross.gGridIndex = crIndex
            End If

            SetHelpLetters()
        End If
        m_IsBusy = False
        Refresh()
    End Sub

    Private Sub CrosswordGame_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each sprite As SpriteClass In m_HelpLetters
            If (sprite.IsTextUnder(e.X, e.Y, True)) Then
                Cursor = Cursors.Hand
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks the selected cell as revealed and plays its letter sound. It uses the second sound
    ''' slot when the active word is the cell's second word. Then it moves to the next letter. When
    ''' no letter is left, the word is complete: the word sound is queued behind the letter sound,
    ''' any animation on the word's head cell starts, and the word is deselected.
    ''' </summary>
    Private Sub CorrectTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        m_CorrectTimer.Stop()

        If (m_Cross.gGridIndex = -1) Then Exit Sub

        m_Cross.gCrossGrid(m_Cross.gGridIndex).isDataVisible = True
        Dim index As Long = 0
        If (m_Cross.gCrossGrid(m_Cross.gGridIndex).headId(1) = m_Cross.gHeadIndex) Then
            index = 1
        End If

        ' OpenMedia's return value is used as the speech timer interval, so the word is spoken
        ' only after this letter sound has had time to play.
        Dim speechLen As Integer = m_Speech.OpenMedia(Language.g_SpeechLetterPath & m_Cross.gCrossGrid(m_Cross.gGridIndex).LetterSound(index) & ".wav")
        m_Speech.PlayMedia(False, False)

        m_Cross.gGridIndex = m_Cross.NextLetterIndex()

        If (m_Cross.gGridIndex = -1) Then
            m_SpeechString = Language.g_SpeechPath & m_Cross.gCrossGrid(m_Cross.gHeadIndex).wordSound
            m_SpeechTimer.Interval = speechLen
            m_SpeechTimer.Start()

            If (m_Cross.gCrossGrid(m_Cross.gHeadIndex).m_IsAnim) Then
                m_Cross.gCrossGrid(m_Cross.gHeadIndex).m_IsAnimActive = True
                m_Cross.gCrossGrid(m_Cross.gHeadIndex).StartAnim(5000, 350, Form.ActiveForm)
            End If
            m_Cross.gHeadIndex = -1
        Else
            SetHelpLetters()
        End If
        Refresh()
    End Sub

    ''' <summary>
    ''' Says the completed word. If NextWordIndex reports -1, no word is left, so the base form's
    ''' new-game timer is started with Tag 1. Because the selection was cleared on completion,
    ''' SetHelpLetters hides the tile text here.
    ''' </summary>
    Private Sub SayWordTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        m_SpeechTimer.Stop()
        m_Speech.OpenMedia(m_SpeechString)
        m_Speech.PlayMedia(False, False)

        Dim crIndex As Long = m_Cross.NextWordIndex
        If (crIndex = -1) Then
            NewGameTimer.Tag = 1
            NewGameTimer.Start()
        End If

        SetHelpLetters()
        Refresh()
    End Sub

    ''' <summary>
    ''' Draws the board first, then the tiles, then the shared frame and buttons, so the shared
    ''' elements appear on top.
    ''' </summary>
    Private Sub CrossForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        If (m_IsBusy) Then Exit Sub
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        m_Cross.DrawCrossword(e.Graphics, False)

        For Each sprite As SpriteClass In m_HelpLetters
            If (sprite.m_bVisible) Then
                sprite.m_bUseTextBgColor = True
                sprite.m_bUseTextBorder = True
                sprite.Draw(e.Graphics, False)
                sprite.DrawString(e.Graphics, True)
            End If
        Next

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
    End Sub
End Class
