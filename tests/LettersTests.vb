Imports System.Linq

''' <summary>
''' The letters mix (ids 27 to 35) at level 0: each game opened as StartGame opens it refuses a
''' wrong answer and wins a round by its rule; then the gaps mended in these games.
''' </summary>
Public Class LettersTests

    Private m_Level As Integer

    ''' <summary>
    ''' Init runs before g_Profile is read, and the level is saved before it is forced to 0, because
    ''' zeroing first would lose the value that Done writes back.
    ''' </summary>
    Private Function Play(ByVal aGame As GameBaseForm) As GameBaseForm
        Init()
        m_Level = g_Profile.m_Level(4)
        g_Profile.m_Level(4) = 0
        Return Open(aGame)
    End Function

    ''' <summary>
    ''' The new-game timer running is the sign that a round was won. The timer is read again after
    ''' the wait, so the result is the same whether the wait ended early or ran out.
    ''' </summary>
    Private Function Won(ByVal aForm As GameBaseForm, ByVal aMs As Integer) As Boolean
        Pump(aMs, Function() aForm.NewGameTimer.Enabled)
        Return aForm.NewGameTimer.Enabled
    End Function

    ''' <summary>
    ''' The timer comes in as Object because Field returns Object. The cast happens on each call of
    ''' the returned condition, which turns true once the timer has stopped.
    ''' </summary>
    Private Function Idle(ByVal aTimer As Object) As Func(Of Boolean)
        Return Function() Not CType(aTimer, Timer).Enabled
    End Function

    ''' <summary>
    ''' Clicks the centre of the rectangle. For example, (10, 20, 40, 30) gives the point (30, 35).
    ''' </summary>
    Private Sub ClickOn(ByVal aForm As Form, ByVal aRect As RectangleF)
        Click(aForm, aRect.X + aRect.Width / 2, aRect.Y + aRect.Height / 2)
    End Sub

    ''' <summary>
    ''' Sends the character straight to the form's OnKeyPress, so no real keyboard or focus is
    ''' needed.
    ''' </summary>
    Private Sub Key(ByVal aForm As Form, ByVal aChar As Char)
        Invoke(aForm, "OnKeyPress", New KeyPressEventArgs(aChar))
    End Sub

    ''' <summary>
    ''' Restores slot 4 of the profile level from m_Level, so this only gives back the right value
    ''' after Play has run in the same test.
    ''' </summary>
    Private Sub Done(ByVal aForm As Form)
        aForm.Close()
        aForm.Dispose()
        g_Profile.m_Level(4) = m_Level
    End Sub

    <Fact>
    Public Sub AlphabetRevealsTypedLetters()
        Dim f As GameBaseForm = Play(New Alphabet)
        Dim lCells As Collection = Field(f, "m_NormalLetters")
        ' Re-evaluated on each call: it gives the first cell that is still active, or Nothing once
        ' every cell is done.
        Dim lActive As Func(Of SpriteClass) = Function() lCells.Cast(Of SpriteClass).FirstOrDefault(Function(s) s.m_bActive)
        Dim lFirst As SpriteClass = lActive()
        ' The key is "z", or "y" when the active letter is "z", so it can never be the right
        ' answer.
        Key(f, If(lFirst.m_Text(0) = "z"c, "y"c, "z"c))
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.False(lFirst.m_bVisible)
        ' Each right key must move the game off the active cell. If a right key left the cell
        ' active, this loop would never end.
        While lActive() IsNot Nothing
            Key(f, lActive().m_Text(0))
        End While
        Assert.True(lFirst.m_bVisible)
        Assert.True(Won(f, 15000))
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterTrainLeavesWhenTheWordIsClicked()
        Dim f As GameBaseForm = Play(New LetterTrain)
        ' Clicks are made only after the train's move timer has started.
        Pump(10000, Function() CType(Field(f, "m_TrainMoveTimer"), Timer).Enabled)
        Dim lWord As Collection = Field(f, "m_Letters")
        Dim lTiles As List(Of SpriteClass) = CType(Field(f, "m_AllLetters"), Collection).Cast(Of SpriteClass).ToList()
        Dim lObstacle As SpriteClass = Field(f, "m_Obstacle")
        ' The obstacle's X is kept so the test can show that a wrong click does not move it.
        Dim lX As Single = lObstacle.m_Rect.X
        ' A Collection is 1-based, so lWord(1) is the word's first letter. The test clicks a tile
        ' whose letter differs from it when case is ignored.
        ClickOn(f, lTiles.Find(Function(s) UCase(s.m_Text) <> UCase(lWord(1).m_Text)).m_Rect)
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.Equal(lX, lObstacle.m_Rect.X)
        For Each lLetter As SpriteClass In lWord
            ' Only tiles that are still shown are candidates, matched by letter with case ignored.
            ClickOn(f, lTiles.Find(Function(s) s.m_bVisible AndAlso UCase(s.m_Text) = UCase(lLetter.m_Text)).m_Rect)
            Assert.True(lLetter.m_bVisible)
        Next
        Assert.True(Won(f, 20000))
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterTrainRunsAtTheLevelSpeedFromTheFirstRound()
        Dim f As GameBaseForm = Play(New LetterTrain)
        ' Level 0 is set by Play, and the train must already run at speed 20 in the first round.
        Assert.Equal(20.0, CType(Field(f, "m_Train"), SpriteClass).m_XMov)
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterTrainTilesHaveTheDefaultLetterSpeech()
        Dim f As GameBaseForm = Play(New LetterTrain)
        For Each lTile As SpriteClass In CType(Field(f, "m_AllLetters"), Collection)
            ' The speech path is the letter folder, then the tile's text, then "1.wav". For
            ' example, tile "a" gives a path ending in "a1.wav".
            Assert.Equal(g_SpeechLetterPath & lTile.m_Text & "1.wav", lTile.m_Speech)
        Next
        Done(f)
    End Sub

    <Fact>
    Public Sub TreePuzzleIsSolvedPieceByPiece()
        Dim f As GameBaseForm = Play(New TreePuzzle)
        Dim lPieces As Collection = Field(f, "m_PuzzleImages")
        ' The drop cells are Rectangles, indexed by a piece's m_ID.
        Dim lCells As Collection = Field(f, "m_DropPos")
        Dim lFirst As SpriteClass = lPieces(1)
        ClickOn(f, lFirst.m_Rect)
        ' The first piece is dropped on cell 2, which is taken as a wrong place for it. The piece
        ' stays active, meaning it is not placed.
        ClickOn(f, CType(lCells(2), Rectangle))
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.True(lFirst.m_bActive)
        For Each lPiece As SpriteClass In lPieces
            ClickOn(f, lPiece.m_Rect)
            ' Each piece is picked up, then dropped on the cell its m_ID names, after which it
            ' should no longer be active.
            ClickOn(f, CType(lCells(lPiece.m_ID), Rectangle))
            Assert.False(lPiece.m_bActive)
        Next
        Assert.True(Won(f, 10000))
        ' After a win, at least one of the three rabbit sprites is shown.
        Assert.True(New String() {"m_RabbitEar", "m_RabbitClap", "m_RabbitToe"}.Any(Function(n) CType(Field(f, n), SpriteClass).m_bVisible))
        Done(f)
    End Sub

    <Fact>
    Public Sub TreePuzzleNextDropsTheHeldPiece()
        Dim f As GameBaseForm = Play(New TreePuzzle)
        ClickOn(f, CType(Field(f, "m_PuzzleImages"), Collection)(1).m_Rect)
        ClickOn(f, f.m_NextBtn.m_Rect)
        Assert.False(f.m_WrongSnd.IsPlaying())
        ' An m_GrabID of -1 means no piece is held after Next.
        Assert.Equal(-1, Field(f, "m_GrabID"))
        Done(f)
    End Sub

    <Fact>
    Public Sub TreePuzzleLetterCardSpeaksItsPicture()
        Dim f As GameBaseForm = Play(New TreePuzzle)
        ' The letter-card round is built directly, so its picture card can be tested without
        ' playing through the tree round.
        Invoke(f, "CreateLetterPuzzle")
        Dim lImage As SpriteClass = Field(f, "m_Image")
        lImage.PlaySpeech()
        Assert.True(Field(lImage, "m_SpeechMedia").IsPlaying())
        Done(f)
    End Sub

    <Fact>
    Public Sub FlashcardsFindsTheAskedCards()
        Dim f As GameBaseForm = Play(New FlashcardsWithLetters)
        Dim lCards As List(Of SpriteClass) = Field(f, "m_Cards")
        Dim lTimer As Timer = Field(f, "m_ShowLetterTimer")
        ' Answers count only after the show timer has stopped, which gives it up to 15 s.
        Pump(15000, Idle(lTimer))
        ' m_CardIndex names the asked card, so any card with another m_ID is a wrong one.
        Dim lWrong As SpriteClass = lCards.Find(Function(s) s.m_ID <> CInt(Field(f, "m_CardIndex")))
        ClickOn(f, lWrong.m_Rect)
        Pump(2000, Function() f.m_WrongSnd.IsPlaying())
        Assert.False(lWrong.m_bVisible)
        While Not f.NewGameTimer.Enabled
            ' The asked index is used as a position in the list, so this relies on the card at
            ' position i having m_ID i.
            ClickOn(f, lCards(CInt(Field(f, "m_CardIndex"))).m_Rect)
            ' Waits until either the round is won or the show timer, started by the right answer,
            ' has stopped again.
            Pump(10000, Function() f.NewGameTimer.Enabled OrElse Not lTimer.Enabled)
        End While
        Assert.True(lCards.All(Function(s) s.m_bVisible))
        Done(f)
    End Sub

    <Fact>
    Public Sub DottedLetterIsTypedLetterByLetter()
        Dim f As GameBaseForm = Play(New DottedLetter)
        Dim lLetters As List(Of SpriteClass) = Field(f, "m_NormalLetters")
        ' The key is "q", or "x" when the first letter is "q", so it never matches.
        Key(f, If(lLetters(0).m_Text.ToLower = "q", "x"c, "q"c))
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' An m_LetterIndex of -1 means no letter has been typed yet.
        Assert.Equal(-1, Field(f, "m_LetterIndex"))
        For Each lLetter As SpriteClass In lLetters
            Key(f, lLetter.m_Text(0))
        Next
        ' After n right keys the index rests on the last letter. For example, 4 letters give 3.
        Assert.Equal(lLetters.Count - 1, Field(f, "m_LetterIndex"))
        Assert.True(Won(f, 8000))
        Done(f)
    End Sub

    <Fact>
    Public Sub DottedLetterLoadsThePictureSound()
        Dim f As GameBaseForm = Play(New DottedLetter)
        ' A sound length above 0 shows that the picture's sound was loaded.
        Assert.True(CType(Field(f, "m_Image"), SpriteClass).SoundLen() > 0)
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterMazeOpensTheChestAtThePathEnd()
        Dim f As GameBaseForm = Play(New LetterMaze)
        Pump(8000, Idle(Field(f, "m_ShowTimer")))
        Dim lCells As List(Of SpriteClass) = Field(f, "m_TableLetters")
        Dim lRects As List(Of RectangleF) = Field(f, "m_TableRects")
        ' The cells' m_ID values give the path order, starting at 0, so a cell whose ID is not 0
        ' is a wrong first step.
        ClickOn(f, lRects(lCells.FindIndex(Function(s) s.m_ID <> 0)))
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' The cells are clicked in path order. For example, with m_LastIndex 5, IDs 0 to 4 are
        ' clicked, and each check before a click shows there is no win until the last one.
        For lID As Integer = 0 To CInt(Field(f, "m_LastIndex")) - 1
            Assert.False(f.NewGameTimer.Enabled)
            ClickOn(f, lRects(lCells.FindIndex(Function(s) s.m_ID = lID)))
        Next
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterMazeGivesTheHelpSettingBack()
        ' Init runs first so the profile exists when the help setting is read, before any game
        ' changes it.
        Init()
        Dim lHelp As Integer = g_Profile.m_HelpSpeech(4)
        Done(Play(New LetterMaze))
        Assert.Equal(lHelp, g_Profile.m_HelpSpeech(4))
    End Sub

    <Fact>
    Public Sub OneLetterMissingTakesEachMissingLetter()
        Dim f As GameBaseForm = Play(New OneLetterMissing)
        Dim lImages As List(Of SpriteClass) = Field(f, "m_Images")
        Dim lBubbles As List(Of SpriteClass) = Field(f, "m_Letters")
        ' Re-evaluated on each call because m_WordIndex moves on. The current image's m_Sound
        ' array, indexed by its m_ID, holds the missing letter.
        Dim lMissing As Func(Of String) = Function() lImages(CInt(Field(f, "m_WordIndex"))).m_Sound(lImages(CInt(Field(f, "m_WordIndex"))).m_ID)
        ClickOn(f, lBubbles.Find(Function(s) s.m_Text <> lMissing()).m_TextRect)
        Assert.True(f.m_WrongSnd.IsPlaying())
        ' A wrong bubble must not start the animation.
        Assert.False(f.AnimTimer.Enabled)
        While Not f.NewGameTimer.Enabled
            ClickOn(f, lBubbles.Find(Function(s) s.m_Text = lMissing()).m_TextRect)
            ' The next click waits until the animation of the last right answer has ended.
            Pump(5000, Idle(f.AnimTimer))
        End While
        ' When every word is filled in, no image text still shows the "_" gap.
        Assert.True(lImages.All(Function(s) Not s.m_Text.Contains("_")))
        Done(f)
    End Sub

    <Fact>
    Public Sub LetterToImageOpensEveryBubble()
        Dim f As GameBaseForm = Play(New LetterToImage)
        Dim lImages As List(Of SpriteClass) = Field(f, "m_Images")
        Dim lSay As Timer = Field(f, "m_SayWordTimer")
        ClickOn(f, lImages(0).m_Rect)
        ' A click while the opening animation still runs must not start the say-word timer.
        Assert.False(lSay.Enabled)
        Pump(8000, Idle(f.AnimTimer))
        For Each lImage As SpriteClass In lImages
            ClickOn(f, lImage.m_Rect)
            Pump(5000, Idle(lSay))
            ' An m_ID of 1 is read here as the image's bubble being open.
            Assert.Equal(1, lImage.m_ID)
        Next
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub HiddenLetterFindsTheWordsLetters()
        Dim f As GameBaseForm = Play(New HiddenLetter)
        Dim lWord As Collection = Field(f, "m_WordLetters")
        Dim lHidden As Collection = Field(f, "m_SelectLetters")
        Dim lShow As Timer = Field(f, "m_ShowLetterTimer")
        ' Re-evaluated on each call: the upper-case letters of the word that are not yet shown.
        Dim lNeeded = Function() lWord.Cast(Of SpriteClass).Where(Function(s) Not s.m_bVisible).Select(Function(s) UCase(s.m_Text))
        Dim lWrong As SpriteClass = Nothing
        ' New games are started until some hidden letter is not in the word, so a wrong choice
        ' exists.
        While lWrong Is Nothing
            Invoke(f, "NewGame")
            lWrong = lHidden.Cast(Of SpriteClass).FirstOrDefault(Function(s) Not lNeeded().Contains(UCase(s.m_Text)))
        End While
        ClickOn(f, lWrong.m_Rect)
        Pump(3000, Idle(lShow))
        Assert.True(f.m_WrongSnd.IsPlaying())
        Dim lCount As Integer = lNeeded().Count
        While lNeeded().Any()
            ClickOn(f, lHidden.Cast(Of SpriteClass).First(Function(s) UCase(s.m_Text) = lNeeded().First()).m_Rect)
            Pump(3000, Idle(lShow))
            ' Each right click must reveal exactly one letter, so a letter that occurs twice takes
            ' two clicks.
            Assert.Equal(lCount - 1, lNeeded().Count)
            lCount -= 1
        End While
        Assert.True(Won(f, 10000))
        Done(f)
    End Sub

End Class
