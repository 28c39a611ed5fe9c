Imports System.Linq

''' <summary>
''' The puzzle mix, ids 9 to 14, 16, 17, with WhoIsThere 42 and Memory 36: each game, opened as
''' StartGame opens it, refuses a wrong move and wins a round by its rule.
''' </summary>
Public Class PuzzleTests

    ''' <summary>Empty item files under aDir\&lt;sub&gt;, made last name first.</summary>
    Private Function Items(ByVal aDir As String, ParamArray aSubs() As String) As String()
        ' Removing any folder left by an earlier run means each subfolder ends up with exactly the
        ' five empty files written below and nothing else.
        If Directory.Exists(aDir) Then Directory.Delete(aDir, True)
        For Each lSub As String In aSubs
            Directory.CreateDirectory(Path.Combine(aDir, lSub))
            ' The files are written from item5 down to item1, so creation order is the reverse of
            ' name order. A test that gets item1 to item5 back therefore shows the loader sorts by
            ' name.
            For i As Integer = 5 To 1 Step -1
                File.WriteAllBytes(Path.Combine(aDir, lSub, "item" & i & ".png"), {})
            Next
        Next
        ' These are bare file names in ascending order, so callers compare them with
        ' Path.GetFileName of the loaded paths.
        Return {"item1.png", "item2.png", "item3.png", "item4.png", "item5.png"}
    End Function

    <Fact>
    Public Sub HalfImageSnapsMatchingHalvesAndSendsAWrongOneBack()
        Dim f = Open(New HalfImage)
        Dim lTop As List(Of SpriteClass) = Field(f, "m_TopImages")
        Dim lLow As List(Of SpriteClass) = Field(f, "m_LowImages")
        ' A lower half followed by a top half with a different m_Speech is a wrong pair.
        Hit(f, lLow(0)) : Hit(f, lTop.Find(Function(s) s.m_Speech <> lLow(0).m_Speech))
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' After a wrong pair, the lower half is expected back at its home rectangle, m_DataRect.
        Assert.Equal(CType(lLow(0).m_DataRect, RectangleF), lLow(0).m_Rect)
        For Each lHalf In lLow
            ' Two halves belong together when their m_Speech values are equal, so Find picks the
            ' matching top half for each lower half.
            Hit(f, lHalf) : Hit(f, lTop.Find(Function(s) s.m_Speech = lHalf.m_Speech))
            ' A matched lower half is expected to have its m_ID reset to 0.
            Assert.Equal(0, lHalf.m_ID)
        Next
        ' Once every lower half is matched, the win animation timer runs.
        Assert.True(f.AnimTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub MatchImageRewardsFourRightCornersAndRefusesAWrongOne()
        Dim f = Open(New MatchImage)
        Dim lA As List(Of SpriteClass) = Field(f, "m_AImages")
        Dim lButtons As List(Of SpriteClass) = Field(f, "m_Buttons")
        ' Any button whose m_ID differs from the first A image is a wrong answer for it.
        Hit(f, lButtons.Find(Function(b) b.m_ID <> lA(0).m_ID))
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' The loop runs over a copy, so it does not depend on lA staying unchanged while the
        ' clicks are handled.
        For Each lImg In lA.ToArray()
            ' The right button for an image is the one with the same m_ID.
            Dim lButton = lButtons.Find(Function(b) b.m_ID = lImg.m_ID)
            Hit(f, lButton)
            ' A right button is hidden once it has been used.
            Assert.False(lButton.m_bVisible)
        Next
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub MatchImagePairsItsFoldersInNameOrder()
        Dim f = Open(New MatchImage)
        ' The theme path points at a temp folder before loading, so only the files made by Items
        ' are seen.
        f.m_ThemePath = Path.Combine(Path.GetTempPath(), "puzzle_match")
        Dim lNames = Items(f.m_ThemePath, "a1", "a2", "b1", "b2", "c1", "c2")
        Invoke(f, "LoadThemeFiles")
        ' Both lists must come back as item1 to item5 even though the files were written in
        ' reverse. Only file names are compared, not the full paths.
        Assert.Equal(lNames, CType(Field(f, "m_FileListA"), List(Of String)).Select(Function(s) Path.GetFileName(s)))
        Assert.Equal(lNames, CType(Field(f, "m_FileListB"), List(Of String)).Select(Function(s) Path.GetFileName(s)))
        Done(f)
    End Sub

    <Fact>
    Public Sub MatchImageClosesOnFoldersOfUnequalCountsInItsFirstRound()
        Dim f = Open(New MatchImage)
        f.m_ThemePath = Path.Combine(Path.GetTempPath(), "puzzle_uneven")
        ' The second folder of each pair loses item5 below, so a1, b1 and c1 hold five files each
        ' while a2, b2 and c2 hold four.
        Items(f.m_ThemePath, "a1", "a2", "b1", "b2", "c1", "c2")
        For Each lSub As String In {"a2", "b2", "c2"}
            File.Delete(Path.Combine(f.m_ThemePath, lSub, "item5.png"))
        Next
        ' Both file lists are emptied, so NewGame starts from no loaded file names.
        CType(Field(f, "m_FileListA"), List(Of String)).Clear()
        CType(Field(f, "m_FileListB"), List(Of String)).Clear()
        ' Every 300 ms, any form other than the game is closed, so a box raised during NewGame
        ' cannot block the test.
        Dim lTimer As New Timer With {.Interval = 300}
        AddHandler lTimer.Tick, Sub()
                                    For Each lBox As Form In Application.OpenForms.Cast(Of Form)().Where(Function(b) b IsNot f).ToArray()
                                        lBox.Close()
                                    Next
                                End Sub
        lTimer.Start()
        Invoke(f, "NewGame")
        Pump(300)
        lTimer.Dispose()
        ' The game form is expected to close itself and be disposed after meeting folders of
        ' unequal size.
        Assert.True(f.IsDisposed)
    End Sub

    <Fact>
    Public Sub RemoveWrongFliesTheOddPictureOffAndRefusesAnother()
        Dim f = Open(New RemoveWrong)
        Dim lImages As List(Of SpriteClass) = Field(f, "m_Images")
        ' Pictures with m_ID 1 are the ordinary ones, so clicking one counts as wrong. The odd one
        ' has m_ID 0.
        Hit(f, lImages.Find(Function(s) s.m_ID = 1))
        Assert.True(f.m_WrongSnd.IsPlaying())
        Dim lOdd = lImages.Find(Function(s) s.m_ID = 0)
        Hit(f, lOdd)
        ' Waits up to 4 s for the next round to be scheduled while the odd picture flies.
        Pump(4000, Function() f.NewGameTimer.Enabled)
        ' The odd picture must have left the client area, either above its top or below its
        ' bottom.
        Assert.True(lOdd.m_Rect.Bottom < 0 Or lOdd.m_Rect.Top > f.ClientRectangle.Height)
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub RemoveWrongTakesTheOddPictureFromAnyOtherList()
        Dim f = Open(New RemoveWrong)
        Dim lLists As List(Of WordList) = Field(f, "m_WordLists")
        ' Maps a sprite to the index of the word list whose words, turned into speech paths as
        ' g_SpeechPath & word & ".wav", include the sprite's m_Speech. It gives -1 if no list
        ' does.
        Dim lListOf = Function(s As SpriteClass) lLists.FindIndex(Function(l) CType(Field(l, "m_WordDataList"), List(Of WordDataClass)).Exists(Function(w) g_SpeechPath & w.word & ".wav" = s.m_Speech))
        Dim lOdd As New List(Of Integer)
        For i As Integer = 1 To 20
            Invoke(f, "NewGame")
            Dim lImages As List(Of SpriteClass) = Field(f, "m_Images")
            ' Only rounds whose ordinary pictures come from a list other than list 0 are counted.
            ' For those rounds, the list of the odd picture is recorded.
            If lListOf(lImages.Find(Function(s) s.m_ID = 1)) <> 0 Then lOdd.Add(lListOf(lImages.Find(Function(s) s.m_ID = 0)))
        Next
        ' Over the 20 rounds, at least one odd picture must come from a list other than 0, so list
        ' 0 is not the only source of odd pictures.
        Assert.Contains(lOdd, Function(l) l <> 0)
        Done(f)
    End Sub

    <Fact>
    Public Sub MakeSameImageLocksEachPieceInItsPlaceAndReturnsAWrongDrop()
        Dim f = Open(New MakeSameImage)
        Dim lParts As List(Of SpriteClass) = Field(f, "m_PickImages")
        Dim lOld As RectangleF = lParts(0).m_Rect
        ' Hit needs nothing but an m_Rect, so this anonymous object clicks the centre of piece 1's
        ' target place. That is a wrong drop for piece 0.
        Hit(f, lParts(0)) : Hit(f, New With {.m_Rect = lParts(1).m_DataRect})
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' A wrong drop returns the piece to the location it was picked from.
        Assert.Equal(lOld.Location, lParts(0).m_Rect.Location)
        For Each lPart In lParts
            Hit(f, lPart) : Hit(f, New With {.m_Rect = lPart.m_DataRect})
            ' A piece dropped on its own m_DataRect becomes inactive, so it is locked in place.
            Assert.False(lPart.m_bActive)
        Next
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub MakeSameImageTakesItsPiecesInNameOrder()
        Dim f = Open(New MakeSameImage)
        Dim lDir As String = Path.Combine(Path.GetTempPath(), "puzzle_same")
        ' An empty subfolder name puts the five files straight into lDir.
        Dim lNames = Items(lDir, "")
        ' The theme list is reduced to this one folder at index 0, so LoadThemeGfx reads it.
        f.m_ThemeList.Clear() : f.m_ThemeList.Add(lDir) : f.m_ThemeIndex = 0
        Invoke(f, "LoadThemeGfx")
        Assert.Equal(lNames, CType(Field(f, "m_PickImages"), List(Of SpriteClass)).Select(Function(s) Path.GetFileName(s.m_Path)))
        Done(f)
    End Sub

    <Fact>
    Public Sub WhoIsThereShowsTheAnimalOnAClickThenTheNextScene()
        ' m_GameType 1 selects the who-is-there game. Type 0 is the listen-and-point game tested
        ' below.
        Dim f = Open(New WhoIsThere With {.m_GameType = 1})
        Dim lAnim As SpriteClass = Field(f, "m_Anim")
        Click(f, 800, 450)
        Assert.True(lAnim.m_bVisible)
        Assert.True(f.AnimTimer.Enabled)
        ' Waits up to 6 s for the animal to hide again. Its timer must stop with it.
        Pump(6000, Function() Not lAnim.m_bVisible)
        Assert.False(lAnim.m_bVisible)
        Assert.False(f.AnimTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub ListenAndPointRemovesTheSpokenCardsAndRefusesAnother()
        Dim f = Open(New WhoIsThere With {.m_GameType = 0})
        Dim lCards As List(Of SpriteClass) = Field(f, "m_Words")
        Dim lWord As SpriteClass = Field(f, "m_CurrentWord")
        ' Any card whose text differs from the current word is wrong.
        Hit(f, lCards.Find(Function(c) c.m_Text <> lWord.m_Text))
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' A wrong click removes no card.
        Assert.True(lCards.TrueForAll(Function(c) c.m_bActive))
        ' m_CurrentWord is read again on each pass because a right answer moves it to the next
        ' card. When it becomes Nothing, every card has been taken.
        Do While Field(f, "m_CurrentWord") IsNot Nothing
            lWord = Field(f, "m_CurrentWord")
            Hit(f, lWord)
            Assert.False(lWord.m_bActive)
        Loop
        Assert.True(f.AnimTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub ScratchClearsCellsWithTheButtonDownAndShowsThePicture()
        Dim f = Open(New Scratch)
        Dim lAreas As IList = Field(f, "m_AreasList")
        ' The scratch layer is expected to have 192 cells.
        Assert.Equal(192, lAreas.Count)
        Dim lRect As Rectangle = lAreas(0).m_Rect
        ' Moving the mouse with no button pressed must not clear a cell.
        Invoke(f, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, lRect.X + 5, lRect.Y + 5, 0))
        Assert.False(lAreas(0).m_Done)
        For Each lArea In lAreas
            ' A left MouseDown on each cell clears it. Clearing all of them starts the picture's
            ' animation.
            Mouse(f, "MouseDown", lArea.m_Rect.X + 5, lArea.m_Rect.Y + 5)
        Next
        Assert.True(f.AnimTimer.Enabled)
        Pump(6000, Function() f.NewGameTimer.Enabled)
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub ImagePartPuzzleLocksHomeTilesAndIsSolvedBySwaps()
        Dim f = Open(New ImagePartPuzzle)
        Dim lParts As List(Of SpriteClass) = Field(f, "m_PuzzleParts")
        Dim lHome As List(Of RectangleF) = Field(f, "m_CorrectRects")
        For i As Integer = 0 To lParts.Count - 1
            Dim lAt As RectangleF = lHome(i)
            ' When a tile is away from its home rectangle, selecting it and then the tile now
            ' sitting there swaps the two. After this, tile i is home.
            If lParts(i).m_Rect <> lAt Then Hit(f, lParts(i)) : Hit(f, lParts.Find(Function(p) p.m_Rect = lAt))
            ' A tile in its home place is expected to be inactive, that is, locked.
            Assert.False(lParts(i).m_bActive)
        Next
        ' Clicking a locked tile gives the wrong sound and leaves no selection, shown by m_SelA
        ' being -1.
        Hit(f, lParts(0))
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.Equal(-1, Field(f, "m_SelA"))
        Pump(1000, Function() f.NewGameTimer.Enabled)
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub ImagePartPuzzleNextDropsTheSelectedTile()
        Init()
        Dim lLevel As Integer = g_Profile.m_Level(2)
        ' Level 2 of mix 2 is set before opening, so the first round has more tiles. The level
        ' drops to 0 before Next, so the next round is built at level 0.
        g_Profile.m_Level(2) = 2
        Dim f = Open(New ImagePartPuzzle)
        Dim lParts As List(Of SpriteClass) = Field(f, "m_PuzzleParts")
        ' Selects the last active tile, so a tile is selected when Next is pressed.
        Hit(f, lParts.FindLast(Function(p) p.m_bActive))
        g_Profile.m_Level(2) = 0
        Hit(f, f.m_NextBtn)
        g_Profile.m_Level(2) = lLevel
        ' The same list object now holds the 4 tiles of the level-0 round, and the selection from
        ' before was dropped.
        Assert.Equal(4, lParts.Count)
        Assert.Equal(-1, Field(f, "m_SelA"))
        Done(f)
    End Sub

    ''' <summary>Turns back a wrong pair, then removes every pair, at level 0 of the mix.</summary>
    Private Sub PlayMemory(ByVal aType As Integer, ByVal aMix As Integer)
        Init()
        Dim lLevel As Integer = g_Profile.m_Level(aMix)
        ' The level is lowered only while the game opens, and restored at once, so later tests see
        ' the profile unchanged.
        g_Profile.m_Level(aMix) = 0
        Dim f = Open(New Memory With {.m_GameType = aType})
        g_Profile.m_Level(aMix) = lLevel
        ' m_Cards is a VB Collection, which is indexed from 1, so lCards(1) is its first card.
        Dim lCards As Collection = Field(f, "m_Cards")
        Assert.Equal(8, lCards.Count)
        Dim lCard As SpriteClass = lCards(1)
        ' A second card with a different m_ID makes a wrong pair.
        Hit(f, lCard) : Hit(f, lCards.Cast(Of SpriteClass).First(Function(c) c.m_ID <> lCard.m_ID))
        ' Waits until no card is turned up.
        Pump(3000, Function() Field(f, "m_NumVisible") = 0)
        Assert.Equal(8, lCards.Count)
        Assert.False(lCard.m_bVisible Or lCard.m_bTextVisible)
        Do While lCards.Count > 0
            lCard = lCards(1)
            ' Pairs share an m_ID and lCard is the first card, so Last with the same m_ID finds
            ' its partner.
            Hit(f, lCard) : Hit(f, lCards.Cast(Of SpriteClass).Last(Function(c) c.m_ID = lCard.m_ID))
            Pump(3000, Function() Field(f, "m_NumVisible") = 0)
            ' A right pair is removed from the collection, so the loop ends once every pair is
            ' gone.
            Assert.DoesNotContain(lCard, lCards.Cast(Of SpriteClass))
        Loop
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub MemoryRemovesPairsAndTurnsBackOthers()
        ' Picture memory, with mix 2's level lowered to 0.
        PlayMemory(0, 2)
    End Sub

    <Fact>
    Public Sub WordMemoryRemovesPictureAndWordPairs()
        ' Word memory, with mix 5's level lowered to 0.
        PlayMemory(1, 5)
    End Sub

    <Fact>
    Public Sub MemoryListButtonLoadsTheChosenListWithThePuzzleMixCapitals()
        Init()
        ' A copy of the capitals is kept so the setting can be put back.
        Dim lCaps As Integer() = CType(g_Profile.m_Capital.Clone(), Integer())
        ' Capitals are off for mix 1 and on for mix 2. Upper-case cards therefore show the game
        ' follows mix 2's setting.
        g_Profile.m_Capital(1) = 0 : g_Profile.m_Capital(2) = 1
        Dim f = Open(New Memory With {.m_GameType = 0})
        Dim lTimer As New Timer With {.Interval = 300}
        AddHandler lTimer.Tick, Sub()
                                    ' The timer does nothing until the list form is open. It then
                                    ' stops itself and clicks the "membirds" category through its
                                    ' handler.
                                    Dim lList = Application.OpenForms.OfType(Of MemorySelectList)().FirstOrDefault()
                                    If lList Is Nothing Then Return
                                    lTimer.Stop()
                                    Invoke(lList, "Category_Click", lList.Controls("membirds"), EventArgs.Empty)
                                End Sub
        lTimer.Start()
        ' The list form opened by this click is answered by the timer above.
        Hit(f, Field(f, "m_SelectListBtn"))
        ' The capitals are restored before the asserts, so a failing assert does not leave them
        ' changed.
        g_Profile.m_Capital = lCaps
        Assert.Equal("membirds", Field(f, "m_SelList"))
        For Each lCard As SpriteClass In Field(f, "m_Cards")
            Assert.Equal(lCard.m_Text.ToUpper(), lCard.m_Text)
        Next
        Done(f)
    End Sub

    <Fact>
    Public Sub RemoveWrongNextStopsTheFlyingPicture()
        Dim f = Open(New RemoveWrong)
        ' Clicking the odd picture starts its flight. Next is pressed while it is still flying.
        Hit(f, CType(Field(f, "m_Images"), List(Of SpriteClass)).Find(Function(s) s.m_ID = 0))
        Hit(f, f.m_NextBtn)
        Pump(300)
        ' Pressing Next must stop the animation timer.
        Assert.False(f.AnimTimer.Enabled)
        Done(f)
    End Sub

End Class
