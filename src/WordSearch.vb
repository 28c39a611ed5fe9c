''' <summary>
''' Runs a word-search round on a crossword grid: word letters stay visible, picture cells are
''' disguised as random letters with a clickable help picture, and about half the blank cells are
''' filled with random decoy letters. Clicking a letter selects it and plays its letter sound. Once
''' every letter of a word is selected, its picture is revealed and the word is spoken after a short
''' delay. Clicking a decoy or disguised cell flashes it red, and a reset timer then clears all
''' unfinished selections. When every word letter is selected, a row timer wipes decoys one grid row
''' per tick and then starts NewGameTimer, while m_IsBusy blocks input and painting as each puzzle
''' is built.
''' </summary>
Public Class WordSearch
	Inherits GameBaseForm


	''' <summary>
	''' Starts true and is set again by each NewGame until the grid and help pictures are built;
	''' while true, mouse handlers and painting return at once.
	''' </summary>
	Private m_IsBusy As Boolean = True
	Public m_Cross As New Crossword
	Private m_CrossSize As String = "large"
	''' <summary>
	''' One-based position in CrossCommon.gCrossFiles of the next puzzle to load; NewGame wraps it
	''' back to 1 after the last entry.
	''' </summary>
	Private m_CrossIndex As Integer = 1
	''' <summary>
	''' One sprite per disguised picture cell; its m_ID holds that cell's grid index, so ShowImage
	''' can hide the sprite once the word is found.
	''' </summary>
	Private m_HelpImages As New List(Of SpriteClass)
	Private m_Speech As New MMedia
	Private m_SpeechString As String
	Private m_SpeechTimer As New Timer
	Private m_ResetTimer As New Timer
	Private m_RowTimer As New Timer

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		m_GameBaseName = "words"
		m_GameName = "wordsearch"
	End Sub
	''' <summary>
	''' The crossword must exist before SetupForm sizes it, and the puzzle list must load before
	''' NewGame reads from it; if the load fails, the form closes.
	''' </summary>
	Private Sub CrossForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		m_IsBusy = True
		AddHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
		AddHandler m_ResetTimer.Tick, AddressOf ResetTimer_Tick
		AddHandler m_RowTimer.Tick, AddressOf RowTimer_Tick


		BackColor = Color.Wheat


		m_Cross.CreateCrossword(200, 200, m_CrossSize)
		LoadMascotAnim("speecha")
		SetupForm()
		If Not CrossCommon.LoadCrosses(m_CrossSize, False) Then
			Me.Close()
		Else
			CrossCommon.SetupLevel(GetMixID)
			CommonModule.ShuffleCollection(CrossCommon.gCrossFiles)

			NewGame()
		End If

	End Sub

	Private Sub WordSearch_Disposed( ByVal sender As Object,  ByVal e As System.EventArgs) Handles Me.Disposed
		' Timers are stopped and unhooked first, so no tick runs against the sprites, crossword or
		' media released below.
		StopTimers()
		RemoveHandler m_SpeechTimer.Tick, AddressOf SpeechTimer_Tick
		RemoveHandler m_ResetTimer.Tick, AddressOf ResetTimer_Tick
		RemoveHandler m_RowTimer.Tick, AddressOf RowTimer_Tick

		CleanUpSpriteList(m_HelpImages)
		m_Cross.CleanUp()
		m_Speech.CloseMedia()

	End Sub
	Private Sub StopTimers()

		NewGameTimer.Stop()
		m_SpeechTimer.Stop()
		m_ResetTimer.Stop()
		m_RowTimer.Stop()
	End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0,  g_Profile.m_NextBtn(GetMixID) <> 0, False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID) <> 0, g_Profile.m_Mascot(GetMixID) <> 0)

        ' The board takes 70% of the client area and is centred horizontally, e.g. a 1000x800
        ' client gives a 700x560 area, placed at X = 500 minus half the resulting gWidth and Y =
        ' 56 × g_HPerc.
        Dim W As Integer = ClientRectangle.Width
        Dim H As Integer = ClientRectangle.Height

        Dim Width As Double = W * 0.7
        Dim Height As Double = H * 0.7

        m_Cross.gUseFrame = False
        m_Cross.gFrameColor = Color.Blue
        m_Cross.gUseFramePattern = False
        m_Cross.gFrameSize = 10

        m_Cross.SetDrawWidth(2)
        m_Cross.ChangeSize(Width, Height)
        m_Cross.Left()
        m_Cross.SetPos(CInt(W * 0.5 - m_Cross.gWidth * 0.5), CInt(H * 0.07 * g_HPerc))

        BackColor = Color.FromArgb(243, 228, 242)
        m_Cross.gBackColor = Color.WhiteSmoke
        m_Cross.gGridColor = Color.LightCoral

        Refresh()

    End Sub
    Public Overrides Sub NewGame()
		m_IsBusy = True
		StopTimers()

		CleanUpSpriteList(m_HelpImages)
		m_Cross.Load(CrossCommon.gCrossFiles(m_CrossIndex))
		m_CrossIndex += 1
		If m_CrossIndex > CrossCommon.gCrossFiles.Count Then m_CrossIndex = 1

		Dim blankCount As Long = 0
		Dim letterCount As Long = 0

		For i As Integer = 0 To UBound(m_Cross.gCrossGrid)
			If m_Cross.Type(i) = "letter" Then
				m_Cross.gCrossGrid(i).isDataVisible = True
			End If
			' A picture cell becomes a letter cell showing a random letter, flagged isHiddenImage
			' so a click on it counts as wrong, and gets a help sprite one grid row high.
			If m_Cross.Type(i) = "image" Then
				m_Cross.gCrossGrid(i).isHiddenImage = True
				m_Cross.gCrossGrid(i).isDataVisible = True
				m_Cross.gCrossGrid(i).letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count)).ToUpper()
				m_Cross.gCrossGrid(i).type = "letter"

				Dim img As New SpriteClass
				With img
					.Load(g_ImagePath + m_Cross.gCrossGrid(i).imageStr, g_WPerc, g_HPerc, Me)
					.LoadSpeech(g_SpeechPath + m_Cross.gCrossGrid(i).wordSound)
					.SetHeight(CInt(m_Cross.gHeight / m_Cross.gRows), True)
					.m_ID = i
					m_HelpImages.Add(img)
				End With

			End If

			If m_Cross.Type(i) = "" Then blankCount += 1

		Next i

		' Fills blank cells with decoys until they number half the blank count, e.g. 40 blanks
		' give 20 decoys; q steps by 2 or 3 and restarts at 0 to 3 past the end. With no blanks,
		' 0/0 is NaN, the comparison is false and the loop is skipped.
		letterCount = 0
		Dim q As Integer = m_Rnd.Next(0, 4)
		Do While ((letterCount / blankCount) * 100) < 50
			If m_Cross.Type(q) = "" Then
				m_Cross.gCrossGrid(q).isTemp = True
				m_Cross.gCrossGrid(q).type = "letter"
				m_Cross.gCrossGrid(q).letter = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count)).ToUpper()
				m_Cross.gCrossGrid(q).isDataVisible = True
				letterCount += 1
			End If
			q += m_Rnd.Next(2, 4)
			If q > UBound(m_Cross.gCrossGrid) Then q = m_Rnd.Next(0, 4)
		Loop

		' Help pictures sit in a centred row just above the stars, each slot 1.3 times the first
		' picture's width; the mascot is hidden if the row reaches it.
		Dim TotW As Integer = m_HelpImages.Count * m_HelpImages(0).m_Rect.Width * 1.3
		Dim L As Integer = ClientRectangle.Width * 0.5 - TotW * 0.5
		For Each s As SpriteClass In m_HelpImages
			Dim T As Integer = m_StarList(0).m_Rect.Top - 20 * g_HPerc - s.m_Rect.Height
			s.SetPos(L, T)
			s.m_bVisible = True
			L += m_HelpImages(0).m_Rect.Width * 1.3
		Next

		If L >= m_Mascot.m_Rect.X Then m_Mascot.m_bVisible = False Else m_Mascot.m_bVisible = (g_Profile.m_Mascot(GetMixID) <> 0)

		m_IsBusy = False
		Refresh()
	End Sub
   
	''' <summary>
	''' Marks every non-decoy cell of the word headed at aHeadIndex as done, so the reset timer
	''' keeps its selection. It also turns any disguised cell back into its picture, hides the
	''' matching help sprite and starts the head cell's animation if it has one.
	''' </summary>
	Private Sub ShowImage(ByVal aHeadIndex As Long)
		If aHeadIndex = -1 Then Exit Sub
		For i As Long = 0 To UBound(m_Cross.gCrossGrid)
			If m_Cross.gCrossGrid(i).headId(0) = aHeadIndex Or m_Cross.gCrossGrid(i).headId(1) = aHeadIndex Then
				If Not m_Cross.gCrossGrid(i).isTemp Then m_Cross.gCrossGrid(i).isDone = True
				If m_Cross.gCrossGrid(i).isHiddenImage Then
					m_Cross.gCrossGrid(i).isHiddenImage = False
					m_Cross.gCrossGrid(i).type = "image"
					For Each img As SpriteClass In m_HelpImages
						If img.m_ID = i Then img.m_bVisible = False : Exit For
					Next

				End If
			End If
		Next i

      If m_Cross.gCrossGrid(aHeadIndex).m_IsAnim Then
			m_Cross.gCrossGrid(aHeadIndex).m_IsAnimActive = True
         m_Cross.gCrossGrid(aHeadIndex).StartAnim(5000, 350, Form.ActiveForm)
      End If
   End Sub
	''' <summary>
	''' A word is done when every letter cell naming aHeadIndex in either head slot, except the head
	''' cell itself, is selected.
	''' </summary>
	Private Function IsWordDone(ByVal aHeadIndex As Long) As Boolean
		If aHeadIndex = -1 Then Return False
		For i As Integer = 0 To UBound(m_Cross.gCrossGrid)
			If i <> aHeadIndex AndAlso _
				(aHeadIndex = m_Cross.gCrossGrid(i).headId(0) Or aHeadIndex = m_Cross.gCrossGrid(i).headId(1)) Then
				If m_Cross.gCrossGrid(i).type = "letter" AndAlso Not m_Cross.gCrossGrid(i).isSelected Then Return False
			End If
		Next i
		Return True
	End Function
	''' <summary>
	''' The game is over when no letter cell naming a head in either slot remains unselected; cells
	''' with both head ids at -1 are ignored.
	''' </summary>
	Private Function IsGameOver() As Boolean
		For i As Integer = 0 To UBound(m_Cross.gCrossGrid)
			If m_Cross.gCrossGrid(i).type = "letter" AndAlso _
				(m_Cross.gCrossGrid(i).headId(0) <> -1 Or m_Cross.gCrossGrid(i).headId(1) <> -1) AndAlso _
				Not m_Cross.gCrossGrid(i).isSelected Then
				Return False
			End If
		Next i
		Return True
	End Function
	''' <summary>
	''' Shows a hand over help pictures and highlights the hovered letter cell through gGridIndex,
	''' unless that cell is already selected.
	''' </summary>
	Private Sub WordSearchForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
		If m_IsBusy Then Exit Sub
		For Each img As SpriteClass In m_HelpImages
			If img.IsUnder(e.X, e.Y, False) Then Cursor = Cursors.Hand
		Next
		m_Cross.gGridIndex = -1
		Dim i As Integer = m_Cross.GetCrossIndex(e.X, e.Y)
		If i < 0 Then Exit Sub
		If m_Cross.gCrossGrid(i).isSelected Then Exit Sub
		If m_Cross.Type(i) = "letter" Then m_Cross.gGridIndex = i
		Refresh()
	End Sub
	Private Sub CrossForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
		If m_IsBusy Then Exit Sub

		' A help picture click speaks its word and reveals it outright, passing the sprite's cell
		' index to ShowImage as the word's head.
		For Each img As SpriteClass In m_HelpImages
			If img.IsUnder(e.X, e.Y, False) Then img.PlaySpeech() : ShowImage(img.m_ID) : Refresh() : Exit Sub
		Next
		m_Cross.gGridIndex = -1
		Dim i As Long = m_Cross.GetCrossIndex(e.X, e.Y)
		If i = -1 Then Exit Sub
		' Decoys and disguised picture cells are wrong picks, and the reset timer then clears
		' every selection not yet part of a found word.
		If m_Cross.gCrossGrid(i).isTemp Or m_Cross.gCrossGrid(i).isHiddenImage Then
			m_WrongSnd.PlayMedia(False, False)
			m_Cross.gCrossGrid(i).bgColor = Color.Red
			m_ResetTimer.Enabled = True
		Else
			If m_Cross.Type(i) = "image" Then
				m_Speech.OpenMedia(g_SpeechPath + m_Cross.gCrossGrid(i).wordSound)
				m_Speech.PlayMedia(False, False)
			Else
				m_Cross.gCrossGrid(i).isSelected = True
				m_Cross.gCrossGrid(i).bgColor = Color.FromArgb(207, 241, 248)
				Refresh()

				Dim c As Integer = 1
				If m_Cross.gCrossGrid(i).isSelected Then
					Dim LIndex As Long = -1
					Dim l As String

					' The letter sound comes from head slot 0 or 1, and slot 1 wins when both are
					' set; c keeps OpenMedia's return value and later lengthens the word speech
					' delay.
					If m_Cross.gCrossGrid(i).headId(0) <> -1 Then LIndex = 0
					If m_Cross.gCrossGrid(i).headId(1) <> -1 Then LIndex = 1

					If LIndex >= 0 Then
						l = g_SpeechLetterPath + m_Cross.gCrossGrid(i).LetterSound(LIndex) + ".wav"
						c = m_Speech.OpenMedia(l)
						m_Speech.PlayMedia(False, False)
					End If

				End If


      ' Both words through the cell are checked; when both finish, word 1's picture is shown at
      ' once, but d ends as 0, so only word 0's sound is queued.
      Dim d As Long = -1
				If IsWordDone(m_Cross.gCrossGrid(i).headId(1)) Then d = 1 : ShowImage(m_Cross.gCrossGrid(i).headId(d))
				If IsWordDone(m_Cross.gCrossGrid(i).headId(0)) Then d = 0

				If d >= 0 Then
					ShowImage(m_Cross.gCrossGrid(i).headId(d))

					' i now points to the head cell, whose wordSound SpeechTimer_Tick speaks after
					' c + 500 ms, e.g. 501 ms when no letter sound was opened.
					i = m_Cross.gCrossGrid(i).headId(d)
					m_SpeechString = g_SpeechPath + m_Cross.gCrossGrid(i).wordSound
					m_SpeechTimer.Interval = c + 500
					m_SpeechTimer.Start()
				End If

			End If
		End If
		Refresh()
	End Sub

	''' <summary>
	''' One-shot: cells in found words keep their selection and colour, and all others return to
	''' white and unselected.
	''' </summary>
	Private Sub ResetTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		m_ResetTimer.Stop()
		For i As Integer = 0 To UBound(m_Cross.gCrossGrid)
			If Not m_Cross.gCrossGrid(i).isDone Then
				m_Cross.gCrossGrid(i).isSelected = False
				m_Cross.gCrossGrid(i).bgColor = Color.White
			End If
		Next
		Refresh()
	End Sub
   
   
	''' <summary>
	''' One-shot: plays the queued word and, if that completed the puzzle, starts clearing decoys
	''' every 500 ms.
	''' </summary>
	Private Sub SpeechTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		m_SpeechTimer.Stop()
		m_Speech.OpenMedia(m_SpeechString)
		m_Speech.PlayMedia(False, False)
		If IsGameOver() Then
			m_RowTimer.Interval = 500
			m_RowTimer.Enabled = True
		End If

	End Sub
   
	''' <summary>
	''' Each tick clears decoys from the first row still holding any, stopping at the next row start
	''' once one is cleared. When the scan runs off the end of the grid, the row timer stops and
	''' NewGameTimer starts.
	''' </summary>
	Private Sub RowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim first As Boolean = False
		Dim i As Long
		For i = 0 To UBound(m_Cross.gCrossGrid)
			If first And m_Cross.gCrossGrid(i).isRowStart Then Exit For
			If m_Cross.gCrossGrid(i).isTemp Then
				m_Cross.gCrossGrid(i).isTemp = False
				m_Cross.gCrossGrid(i).isDataVisible = False
				m_Cross.gCrossGrid(i).type = ""
				m_Cross.gCrossGrid(i).bgColor = Color.White
				first = True
			End If
		Next i
		If i >= UBound(m_Cross.gCrossGrid) Then
			m_RowTimer.Stop()

			NewGameTimer.Start()
		End If

		Refresh()
	End Sub
	Private Sub CrossForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
		' Skipped while busy, so a half-built puzzle is never drawn; help pictures are painted
		' over the grid.
		If m_IsBusy Then Exit Sub

		e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
		m_Cross.DrawCrossword(e.Graphics, False)
		For Each p As SpriteClass In m_HelpImages
			p.Draw(e.Graphics, False)
		Next

		DrawCommonMainFrame(e.Graphics)
		DrawCommonButtons(e.Graphics)

	End Sub

End Class
