''' <summary>
''' Runs a train-building puzzle: a locomotive drives in showing one symbol, and the player must
''' attach, in the right order, wagons that each show two symbols. SetupSymbols builds a domino
''' chain in which each wagon's left symbol equals the right symbol of the piece before it, so the
''' correct order is the wagons' creation order (m_ID). Mouse clicks pick up and drop a wagon.
''' DropGrabbed accepts it only at m_DropRect and only if it is the next wagon (m_WagonIndex). Each
''' accepted wagon starts a timed move (StartTrain, then UpdateTimer_Tick), and when that move ends
''' the tick either sets the next drop target or, once no wagons are left, sends the train out and
''' starts NewGameTimer.
''' </summary>
Public Class TeddyTrain
	Inherits GameBaseForm

	Private Enum TrainMove
		ENTER = 0
		WAGON = 1
		OUT = 2
	End Enum

	Private m_Train As New SpriteClass
	Private m_Wagon As New SpriteClass
	Private m_Smoke As New SpriteClass
	Private m_Wave As New SpriteClass
	Private m_Flag As New SpriteClass

	Private m_WagonList As New List(Of SpriteClass)
	Private m_SymbolList As New List(Of SpriteClass)

	''' <summary>
	''' The wagon currently carried by the mouse; Nothing while no wagon is held.
	''' </summary>
	Private m_Grabbed As SpriteClass = Nothing

	Private m_DropRect As Rectangle
	''' <summary>
	''' Index of the wagon that must be dropped next. It starts at -1 so that the first
	''' SetupDropRect call moves it to 0.
	''' </summary>
	Private m_WagonIndex As Integer = -1
	Private m_NumWagons As Integer = 2

	Private m_MoveShortSnd As New MMedia
	Private m_MoveLongSnd As New MMedia
	Private m_MoveOutSnd As New MMedia
	Private m_PickupSnd As New MMedia

	Private m_UpdateTimer As New Timer

	''' <summary>
	''' Re-entrancy flag for UpdateTimer_Tick, so a tick that fires while one is running returns at
	''' once.
	''' </summary>
	Private m_InTick As Integer = 0

	Public Sub New()
		m_GameBaseName = "teddy"
		m_GameName = "teddytrain"

	End Sub

	Private Sub TeddyTrain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		AddHandler m_UpdateTimer.Tick, AddressOf UpdateTimer_Tick
		m_UpdateTimer.Interval = 50

		LoadGfx()
		SetupForm()
		LoadSfx()

		NewGame()
	End Sub

	Private Sub LoadGfx()
		Dim i As Integer

		m_Background.Load(AppPath() & "gfx\teddytrain\background.png", g_WPerc, g_HPerc, Me)

		' The numbered images for each animated sprite are loaded in turn into that same sprite.
		For i = 0 To 3
			m_Train.Load(AppPath() & "gfx\teddytrain\train" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
		Next

		For i = 0 To 3
			m_Wagon.Load(AppPath() & "gfx\teddytrain\wagon" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
		Next

		For i = 0 To 5
			m_Smoke.Load(AppPath() & "gfx\teddytrain\smoke" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
		Next

		For i = 0 To 6
			m_Wave.Load(AppPath() & "gfx\teddytrain\wave" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
		Next

		For i = 0 To 8
			m_Flag.Load(AppPath() & "gfx\teddytrain\flag" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
		Next

		' Smoke, wave and flag stay hidden until StartTrain positions and animates them.
		m_Smoke.m_bVisible = False
		m_Wave.m_bVisible = False
		m_Flag.m_bVisible = False

		LoadMascotAnim("girlspeecha")

	End Sub

	Private Sub LoadThemeGfx()
		Dim i As Integer

		' Earlier theme symbols are cleared first, so each new game holds exactly 12 symbols at
		' indices 0–11, the range SetupSymbols draws from.
		CleanUpSpriteList(m_SymbolList)

		For i = 1 To 12
			Dim lSprite As New SpriteClass
			lSprite.Load(AppPath() & "gfx\teddytrain\" & m_ThemeName & "\item" & i.ToString() & ".png", g_WPerc, g_HPerc, Me)
			m_SymbolList.Add(lSprite)
		Next
	End Sub

	Private Sub SetupForm()

		SetupCommonInterface(Me, False)

		ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, False)
		ToogleCommonExtras(g_Profile.m_Star(GetMixID()) <> 0, g_Profile.m_Mascot(GetMixID()) <> 0)

	End Sub

	Private Sub LoadSfx()
		m_MoveShortSnd.OpenMedia(AppPath() & "sfx\teddytrain\moveshort.wav")
		m_MoveLongSnd.OpenMedia(AppPath() & "sfx\teddytrain\movelong.wav")
		m_MoveOutSnd.OpenMedia(AppPath() & "sfx\teddytrain\moveout.wav")
		m_PickupSnd.OpenMedia(AppPath() & "sfx\teddytrain\pick.wav")
	End Sub

	Private Sub TeddyTrain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

		' The timer is stopped before the sprites are cleaned up, so no later tick can move or
		' draw released sprites.
		m_UpdateTimer.Stop()
		RemoveHandler m_UpdateTimer.Tick, AddressOf UpdateTimer_Tick

		m_Background.CleanUp()
		m_Train.CleanUp()
		m_Wagon.CleanUp()
		m_Smoke.CleanUp()
		m_Wave.CleanUp()
		m_Flag.CleanUp()

		m_Grabbed = Nothing
		CleanUpSpriteList(m_WagonList)
		CleanUpSpriteList(m_SymbolList)

		m_MoveShortSnd.CloseMedia()
		m_MoveLongSnd.CloseMedia()
		m_MoveOutSnd.CloseMedia()
		m_PickupSnd.CloseMedia()

	End Sub

	Public Overrides Sub NewGame()
		m_Train.SetPos(CInt(ClientRectangle.Width * g_WPerc), CInt(45.0F * g_HPerc))

		' Level sets the theme range and the wagon count. Random.Next excludes its upper bound, so
		' level 0 gets theme0 or theme1 with 2 wagons, level 1 gets theme2 to theme4 with 4
		' wagons, and level 2 gets theme5 or theme6 with 6 wagons. Any other level gets 2 to 6
		' wagons.
		Select Case g_Profile.m_Level(GetMixID())
			Case 0
				m_ThemeName = "theme" & m_Rnd.Next(0, 2).ToString
				m_NumWagons = 2
			Case 1
				m_ThemeName = "theme" & m_Rnd.Next(2, 5).ToString
				m_NumWagons = 4
			Case 2
				m_ThemeName = "theme" & m_Rnd.Next(5, 7).ToString
				m_NumWagons = 6
			Case Else
				NextTheme()
				m_NumWagons = m_Rnd.Next(2, 7)
		End Select

		' The order below matters: symbols must be loaded and wagons created before SetupSymbols
		' can assign symbol indices to them.
		m_WagonIndex = -1

		LoadThemeGfx()
		SetupWagons()
		SetupSymbols()
		Refresh()
		StartTrain(TrainMove.ENTER)

	End Sub

	Private Sub SetupWagons()
		Dim lPosX As Integer
		Dim lPosY As Integer

		CleanUpSpriteList(m_WagonList)

		Dim lWagonWidth As Integer
		Dim lOffset As Integer

		' All wagons share the m_Wagon images, start active (not yet attached) and take their
		' creation index as m_ID, which is the attach order DropGrabbed checks.
		For i As Integer = 0 To m_NumWagons - 1
			Dim lSprite As New SpriteClass
			lSprite.SetExternalImages(m_Wagon, True)
			lSprite.m_bUnscaled = True
			lSprite.m_bActive = True
			lSprite.m_ID = i
			m_WagonList.Add(lSprite)
		Next

		lWagonWidth = CInt(m_WagonList(0).m_Rect.Width)
		' Centres a row of three wagons separated by gaps of 0.2 wagon widths. For example, a
		' client width of 1024 and a wagon width of 200 give (1024 - 600 - 80) / 2 = 172, so the
		' wagons sit at x = 172, 412 and 652.
		lOffset = CInt((ClientRectangle.Width - (3 * lWagonWidth) - (2 * lWagonWidth * 0.2)) * 0.5)

		lPosX = lOffset
		lPosY = CInt(473.0F * g_HPerc)

		For i As Integer = 0 To m_WagonList.Count - 1

			Dim lSprite As SpriteClass = m_WagonList(i)
			lSprite.SetPos(lPosX, lPosY)

			lPosX = CInt(lPosX + lSprite.m_Rect.Width * 1.2)

			' After the third wagon, the fourth to sixth wagons start a second row 1.05 wagon
			' heights lower.
			If i = 2 Then
				lPosX = lOffset
				lPosY = CInt(lPosY + lSprite.m_Rect.Height * 1.05)
			End If
		Next

		ShuffleSpriteListPos(m_WagonList)

		' The final slot of each wagon is saved in m_DataRect, and DropGrabbed returns a wrongly
		' dropped wagon there.
		For Each lSprite As SpriteClass In m_WagonList
			lSprite.m_DataRect = Rectangle.Round(lSprite.m_Rect)
		Next

	End Sub

	Private Sub SetupSymbols()
		Dim lPossibleList As New List(Of Integer)

		For i As Integer = 0 To m_SymbolList.Count - 1
			lPossibleList.Add(i)
		Next

		' Builds a chain of distinct symbols. With a draw of 4 and then 7, the train shows 4,
		' wagon 0 shows 4|7 and wagon 1 starts with 7. Each left symbol is removed from the pool
		' before the right one is drawn, so neighbours never repeat. Six wagons use at most 7 of
		' the 12 symbols.
		Dim lIndex As Integer = m_Rnd.Next(0, lPossibleList.Count)
		m_Train.m_Data(0) = lPossibleList(lIndex)

		For Each lSprite As SpriteClass In m_WagonList
			lSprite.m_Data(0) = lPossibleList(lIndex)
			lPossibleList.RemoveAt(lIndex)

			lIndex = m_Rnd.Next(0, lPossibleList.Count)
			lSprite.m_Data(1) = lPossibleList(lIndex)
		Next

	End Sub

	Private Function SetupDropRect() As Boolean
		' For a train with 2 wagons, the calls give indices 0, 1 and then 2. At 2 the function
		' returns False, which UpdateTimer_Tick takes as the signal to send the train out.
		m_WagonIndex += 1

		If m_WagonIndex >= m_WagonList.Count Then
			Return False
		End If

		m_DropRect.Width = CInt(m_WagonList(0).m_Rect.Width)
		m_DropRect.Height = CInt(m_WagonList(0).m_Rect.Height)

		' The first wagon couples at the locomotive's right edge, offset down by 176 scaled units.
		' Later wagons couple right after the previously attached wagon, because list order equals
		' attach order.
		If m_WagonIndex = 0 Then
			m_DropRect.X = CInt(m_Train.m_Rect.Right)
			m_DropRect.Y = CInt(m_Train.m_Rect.Top + (176 * g_HPerc))

		Else
			m_DropRect.X = CInt(m_WagonList(m_WagonIndex - 1).m_Rect.Right)
			m_DropRect.Y = CInt(m_WagonList(m_WagonIndex - 1).m_Rect.Top)
		End If

		Return True
	End Function

	Private Sub StartTrain(ByVal aMoveType As TrainMove)

		If aMoveType = TrainMove.ENTER Then

			m_MoveLongSnd.PlayMedia(False, False)

			' Enters from the right edge and stops at x = 170 × g_WPerc. The WAGON and OUT moves
			' shift the stop point left by one and by two wagon widths from the current position.
			m_Train.m_Rect.X = ClientRectangle.Width
			m_Train.m_DataRect.X = CInt(170.0F * g_WPerc)
			m_Train.m_XMov = -300
		End If

		If aMoveType = TrainMove.WAGON Then

			m_MoveShortSnd.PlayMedia(False, False)

			m_Train.m_DataRect.X = CInt(m_Train.m_Rect.X - m_WagonList(0).m_Rect.Width)
			m_Train.m_XMov = -120
		End If

		If aMoveType = TrainMove.OUT Then

			m_MoveOutSnd.PlayMedia(False, False)

			m_Train.m_DataRect.X = CInt(m_Train.m_Rect.X - (m_WagonList(0).m_Rect.Width * 2))
			m_Train.m_XMov = -150
		End If

		m_Train.ResetTimer()
		m_Train.m_LoopAnim = True
		m_Train.StartAnim(250, Me)

		For i As Integer = 0 To m_WagonList.Count - 1
			' Only attached (inactive) wagons animate with the train. Wagons still waiting in the
			' yard stay still.
			If m_WagonList(i).m_bActive Then Continue For

			m_WagonList(i).ResetTimer()
			m_WagonList(i).m_LoopAnim = True
			m_WagonList(i).StartAnim(250, Me)
		Next

		m_Smoke.ResetTimer()
		m_Smoke.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))
		m_Smoke.m_LoopAnim = True
		m_Smoke.StartAnim(250, Me)

		m_Wave.m_bVisible = False
		m_Flag.m_bVisible = False

		' The Integer 0 or 1 converts to Boolean, so the wave and the flag each have an even
		' chance of playing with this move.
		If m_Rnd.Next(0, 2) Then
			m_Wave.ResetTimer()
			m_Wave.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))
			m_Wave.m_LoopAnim = True
			m_Wave.StartAnim(250, Me)

		Else
			m_Flag.ResetTimer()
			m_Flag.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))
			m_Flag.m_LoopAnim = True
			m_Flag.StartAnim(250, Me)
		End If

		' The tag records the move type so that the tick knows what to do when the train reaches
		' its stop point.
		m_UpdateTimer.Tag = aMoveType
		m_UpdateTimer.Start()

	End Sub

	Private Sub UpdateTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim lPosX As Integer

		If m_InTick = 1 Then Return
		m_InTick = 1

		m_Train.Update()

		m_Smoke.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))
		m_Wave.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))
		m_Flag.SetPos(CInt(m_Train.m_Rect.X), CInt(m_Train.m_Rect.Y))

		' Once the train passes its target X, it is snapped back to the target exactly and every
		' animation and the timer stop.
		If m_Train.m_Rect.X < m_Train.m_DataRect.X Then
			m_Train.m_Rect.X = m_Train.m_DataRect.X

			m_UpdateTimer.Stop()
			m_Train.StopAnim(True)
			m_Smoke.StopAnim(True)
			m_Wave.StopAnim(True)
			m_Flag.StopAnim(True)

			For i As Integer = 0 To m_WagonList.Count - 1
				m_WagonList(i).StopAnim(True)
			Next

			m_Smoke.m_bVisible = False
		End If

		' On WAGON and OUT moves, the attached wagons are chained right after the locomotive. The
		' loop stops at the first still-active wagon, which relies on wagons being attached
		' strictly in list order.
		If Not (m_UpdateTimer.Tag = TrainMove.ENTER) Then
			lPosX = CInt(m_Train.m_Rect.Right)

			For i As Integer = 0 To m_WagonList.Count - 1
				If m_WagonList(i).m_bActive Then Exit For

				m_WagonList(i).m_Rect.X = lPosX
				lPosX = CInt(m_WagonList(i).m_Rect.Right)
			Next
		End If

		' Only the strip from the top down to the train's bottom edge is redrawn, which covers the
		' train, the effects and the attached wagons.
		Invalidate(New Rectangle(0, 0, ClientRectangle.Width, CInt(m_Train.m_Rect.Bottom)))

		' A stopped timer means this tick completed the move. It then decides the next step: after
		' ENTER set the first drop target, after OUT start a new game, after WAGON set the next
		' target or leave when none remain.
		If m_UpdateTimer.Enabled = False Then

			If m_UpdateTimer.Tag = TrainMove.ENTER Then
				SetupDropRect()

			ElseIf m_UpdateTimer.Tag = TrainMove.OUT Then
				NewGameTimer.Start()

			ElseIf m_UpdateTimer.Tag = TrainMove.WAGON Then
				If SetupDropRect() = False Then
					StartTrain(TrainMove.OUT)
				End If
			End If
		End If

		m_InTick = 0
	End Sub

	Private Sub TeddyTrain_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseMove
		' All mouse input is ignored while the train is moving.
		If m_UpdateTimer.Enabled Then Return

		If m_Grabbed IsNot Nothing Then

			' A held wagon follows the cursor centred under it. Hovering over a wagon switches it
			' to frame 1 and shows a hand cursor.
			m_Grabbed.SetPos(CInt(e.X - (m_Grabbed.m_Rect.Width * 0.5)), CInt(e.Y - (m_Grabbed.m_Rect.Height * 0.5)))
			m_Grabbed.Invalidate()
			Exit Sub
		End If

		For Each lSprite As SpriteClass In m_WagonList

			If lSprite.IsUnder(e.X, e.Y, False) Then
				lSprite.SetFrame(1, True)
				Me.Cursor = Cursors.Hand
				Exit Sub
			End If
		Next

	End Sub

	Private Sub TeddyTrain_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseClick
		If m_UpdateTimer.Enabled Then Return

		' The first click picks up an active wagon under the cursor, and the next click drops it
		' wherever it is.
		If m_Grabbed Is Nothing Then
			For Each lSprite As SpriteClass In m_WagonList
				If lSprite.IsUnder(e.X, e.Y, False) And lSprite.m_bActive Then
					m_PickupSnd.PlayMedia(False, False)

					m_Grabbed = lSprite
					Exit For
				End If
			Next
		Else
			DropGrabbed(e.X, e.Y)
		End If

		Refresh()
	End Sub

	Private Sub DropGrabbed(ByVal aX As Single, ByVal aY As Single)

		If m_Grabbed IsNot Nothing Then
			' The drop is accepted only if this is the next wagon in the chain and it overlaps the
			' current drop target. It then snaps into place, becomes inactive, and moves the train
			' forward one wagon.
			If m_Grabbed.m_ID = m_WagonIndex And m_DropRect.IntersectsWith(Rectangle.Round(m_Grabbed.m_Rect)) Then
				m_CorrectSnd.PlayMedia(False, False)
				m_Grabbed.Invalidate()

				m_Grabbed.m_bActive = False

				m_Grabbed.SetPos(m_DropRect.X, m_DropRect.Y)
				StartTrain(TrainMove.WAGON)

			Else
				m_WrongSnd.PlayMedia(False, False)
				' A rejected wagon goes back to its slot in the yard.
				m_Grabbed.SetPos(m_Grabbed.m_DataRect.X, m_Grabbed.m_DataRect.Y)

			End If
		End If

		m_Grabbed = Nothing
	End Sub

	Private Sub TeddyMatchImage_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint

		m_Background.Draw(e.Graphics, False)

		m_Train.Draw(e.Graphics, False)

		' Symbol positions are offsets from each sprite's origin. The train has one symbol, and
		' each wagon has a left and a right symbol.
		m_SymbolList.Item(m_Train.m_Data(0)).DrawAt(e.Graphics, m_Train.m_Rect.X + (192 * g_HPerc), m_Train.m_Rect.Y + (232 * g_HPerc))

		For Each lSprite As SpriteClass In m_WagonList
			lSprite.Draw(e.Graphics, False)

			m_SymbolList(lSprite.m_Data(0)).DrawAt(e.Graphics, lSprite.m_Rect.X + (43 * g_HPerc), lSprite.m_Rect.Y + (56 * g_HPerc))
			m_SymbolList(lSprite.m_Data(1)).DrawAt(e.Graphics, lSprite.m_Rect.X + (156 * g_HPerc), lSprite.m_Rect.Y + (56 * g_HPerc))
		Next

		m_Smoke.Draw(e.Graphics, False)

		m_Wave.Draw(e.Graphics, False)

		m_Flag.Draw(e.Graphics, False)

		' The held wagon is drawn a second time, after everything else, so that it appears above
		' the other wagons and the effects.
		If m_Grabbed IsNot Nothing Then

			m_Grabbed.Draw(e.Graphics, False)

			m_SymbolList(m_Grabbed.m_Data(0)).DrawAt(e.Graphics, m_Grabbed.m_Rect.X + (43 * g_HPerc), m_Grabbed.m_Rect.Y + (56 * g_HPerc))
			m_SymbolList(m_Grabbed.m_Data(1)).DrawAt(e.Graphics, m_Grabbed.m_Rect.X + (156 * g_HPerc), m_Grabbed.m_Rect.Y + (56 * g_HPerc))
		End If

		DrawCommonMainFrame(e.Graphics)

		DrawCommonButtons(e.Graphics)
	End Sub

End Class
