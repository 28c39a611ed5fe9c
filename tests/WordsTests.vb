''' <summary>
''' The words mix (ids 37 to 41, 43, 44): each game opened as StartGame opens it refuses a wrong
''' answer and wins a round by its rule; then the gaps mended in these games.
''' </summary>
Public Class WordsTests

    ''' <summary>
    ''' The tests read m_StarIndex rising above 0 as a won round.
    ''' </summary>
    Private Function Stars(ByVal aForm As Form) As Integer
        Return CInt(Field(aForm, "m_StarIndex"))
    End Function

    ''' <summary>
    ''' The form's timers sit in fields whose names begin with an underscore, so "_" is put before
    ''' the given name.
    ''' </summary>
    Private Function Timer(ByVal aForm As Form, ByVal aName As String) As Timer
        Return CType(Field(aForm, "_" & aName), Timer)
    End Function

    Private Sub ClickText(ByVal aForm As Form, ByVal aSprite As SpriteClass)
        ' The click goes to the centre of m_TextRect, which can lie apart from m_Rect.
        Click(aForm, aSprite.m_TextRect.X + aSprite.m_TextRect.Width / 2, aSprite.m_TextRect.Y + aSprite.m_TextRect.Height / 2)
    End Sub

    <Fact>
    Public Sub SelectWordToImageTakesTheNamingWord()
        Dim f As Form = Open(New SelectWordToImage)
        Dim lImage As SpriteClass = Field(f, "m_Image")
        Dim lWords As List(Of SpriteClass) = Field(f, "m_WordAreas")
        ClickText(f, lWords.Find(Function(s) s.m_Text <> lImage.m_Text))
        ' A wrong word does not start AnimTimer, so a stopped timer shows the refusal.
        Assert.False(Timer(f, "AnimTimer").Enabled)
        Dim lRight As SpriteClass = lWords.Find(Function(s) s.m_Text = lImage.m_Text)
        ClickText(f, lRight)
        ' The right word's text moves so that its top sits on the picture's bottom edge.
        Assert.Equal(lImage.m_Rect.Bottom, lRight.m_TextRect.Y)
        ' Pump waits up to 8000 for the first star, and exactly one must come.
        Pump(8000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

    <Fact>
    Public Sub SelectWordToImageShowsEachWordInItsShuffledBox()
        ' Init runs before g_Profile is touched; level 5 is set to 2 only while the game opens,
        ' then put back so other tests see the old level.
        Init()
        Dim lLevel As Integer = g_Profile.m_Level(5)
        g_Profile.m_Level(5) = 2
        Dim f As Form = Open(New SelectWordToImage)
        g_Profile.m_Level(5) = lLevel
        For Each s As SpriteClass In Field(f, "m_WordAreas")
            ' At this level each word's text starts at its own box's corner, so the text follows
            ' its box wherever the shuffle put it.
            Assert.Equal(s.m_Rect.Location, s.m_TextRect.Location)
        Next
        Done(f)
    End Sub

    <Fact>
    Public Sub SelectWordToImageLoadsThePictureSound()
        Dim f As Form = Open(New SelectWordToImage)
        Assert.True(CType(Field(f, "m_Image"), SpriteClass).SoundLen() > 0)
        Done(f)
    End Sub

    <Fact>
    Public Sub SortWordsOpensTheDoorForAlphabeticalOrder()
        Dim f As Form = Open(New SortWords)
        Dim lBirds As List(Of SpriteClass) = Field(f, "m_Birds")
        Dim lSlots As List(Of Rectangle) = Field(f, "m_UpperPos")
        ' Birds are taken in m_ID order 0, 1, 2 and put in the slot of the same index, so the test
        ' treats each ID as the bird's alphabetical rank.
        For lID As Integer = 0 To 2
            Dim lBird As SpriteClass = lBirds.Find(Function(b) b.m_ID = lID)
            Click(f, lBird.GetMiddleX(), lBird.GetMiddleY())
            If lID = 1 Then
                ' Slot 0 already holds bird 0, so clicking it must leave bird 1 still picked.
                Click(f, lSlots(0).X + 5, lSlots(0).Y + 5)
                Assert.Same(lBird, Field(f, "m_PickedBird"))
            End If
            Click(f, lSlots(lID).X + 5, lSlots(lID).Y + 5)
        Next
        Dim lDoor As SpriteClass = Field(f, "m_Door")
        ' Frame 1 of m_Door marks the open door, expected within 2000.
        Pump(2000, Function() lDoor.GetFrame() = 1)
        Assert.Equal(1, lDoor.GetFrame())
        Pump(8000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

    <Fact>
    Public Sub CrosswordIsFilledByTypedLetters()
        Dim f As Form = Open(New CrosswordGame)
        Dim lCross As Crossword = Field(f, "m_Cross")
        Dim lCell As Long = lCross.gGridIndex
        ' The key is sure to be wrong: "q" unless the cell's letter is Q, and then "x"; after 200
        ' of pumping the cell must still be hidden.
        Invoke(f, "OnKeyPress", New KeyPressEventArgs(If(lCross.gCrossGrid(lCell).letter = "Q", "x"c, "q"c)))
        Pump(200)
        Assert.False(lCross.gCrossGrid(lCell).isDataVisible)
        Dim lNew As Timer = Timer(f, "NewGameTimer")
        While Not lNew.Enabled
            ' The key typed is the lower case of the current cell's letter, taking the first
            ' character of the LCase result.
            Invoke(f, "OnKeyPress", New KeyPressEventArgs(LCase(lCross.gCrossGrid(lCross.gGridIndex).letter)(0)))
            ' After each key the loop waits until the game is won or has moved on to a cell that
            ' is still hidden with gHeadIndex set.
            Pump(3000, Function() lNew.Enabled OrElse (lCross.gHeadIndex <> -1 AndAlso Not lCross.gCrossGrid(lCross.gGridIndex).isDataVisible))
        End While
        ' NextWordIndex returns -1 once no word is left to fill.
        Assert.Equal(-1, lCross.NextWordIndex())
        Done(f)
    End Sub

    Private Sub PlaysEveryFile(ByVal aForm As Form)
        Dim lPlayed As New HashSet(Of String)
        For i As Integer = 1 To CrossCommon.gCrossFiles.Count
            ' The file at m_CrossIndex is recorded before each NewGame, so Count games give Count
            ' distinct files only if no file repeats.
            lPlayed.Add(CrossCommon.gCrossFiles(CInt(Field(aForm, "m_CrossIndex"))))
            Invoke(aForm, "NewGame")
        Next
        ' With a single file the set check below would pass trivially, so more than one is
        ' required.
        Assert.True(CrossCommon.gCrossFiles.Count > 1)
        Assert.Equal(CrossCommon.gCrossFiles.Count, lPlayed.Count)
        Done(aForm)
    End Sub

    <Fact>
    Public Sub CrosswordPlaysEveryFile()
        PlaysEveryFile(Open(New CrosswordGame))
    End Sub

    <Fact>
    Public Sub WordSearchPlaysEveryFile()
        PlaysEveryFile(Open(New WordSearch))
    End Sub

    <Fact>
    Public Sub HangBirdFillsTheWordFromRightLetters()
        Dim f As Form = Open(New HangBird)
        Dim lWord As String = CType(Field(f, "m_WordData"), WordDataClass).word
        Dim lTiles As List(Of SpriteClass) = Field(f, "m_LowLetters")
        Dim lBird As SpriteClass = Field(f, "m_BuildAnim")
        ClickText(f, lTiles.Find(Function(s) Not lWord.Contains(s.m_Text)))
        ' A wrong letter moves the bird's build animation to frame 3.
        Assert.Equal(3, lBird.GetFrame())
        For Each lTile As SpriteClass In lTiles.FindAll(Function(s) lWord.Contains(s.m_Text))
            ' Right tiles are clicked only while AnimTimer is stopped; once it runs, the rest of
            ' the loop clicks nothing.
            If Not Timer(f, "AnimTimer").Enabled Then ClickText(f, lTile)
        Next
        ' Each gap shows as "-" in the picture's text, so none left means the word is filled.
        Assert.DoesNotContain("-", CType(Field(f, "m_Image"), SpriteClass).m_Text)
        Pump(8000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

    <Fact>
    Public Sub HangBirdLoadsThePictureSound()
        Dim f As Form = Open(New HangBird)
        Assert.True(CType(Field(f, "m_Image"), SpriteClass).SoundLen() > 0)
        Done(f)
    End Sub

    ''' <summary>Clicks the word's letters in spelling order.</summary>
    Private Sub Spell(ByVal aForm As Form, ByVal aWord As String)
        Dim lTiles As List(Of SpriteClass) = Field(aForm, "m_Letters")
        For i As Integer = 0 To aWord.Length - 1
            ' The tile is matched in lower case, because the word was lowered and the tiles may be
            ' upper case.
            ClickText(aForm, lTiles.Find(Function(s) s.m_Text.ToLower() = aWord(i)))
            ' Waiting until m_LetterIndex passes i makes sure each letter is taken before the next
            ' click.
            Pump(2000, Function() CInt(Field(aForm, "m_LetterIndex")) > i)
        Next
    End Sub

    <Fact>
    Public Sub SelectLetterToImageSpellsTheWordInOrder()
        Dim f As Form = Open(New SelectLetterToImage)
        Dim lWord As String = CType(Field(f, "m_WordData"), WordDataClass).word.ToLower()
        Dim lTiles As List(Of SpriteClass) = Field(f, "m_Letters")
        ' A tile other than the word's first letter must be refused, which leaves AnimTimer
        ' stopped.
        ClickText(f, lTiles.Find(Function(s) s.m_Text.ToLower() <> lWord(0)))
        Assert.False(Timer(f, "AnimTimer").Enabled)
        Spell(f, lWord)
        Pump(8000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

    <Fact>
    Public Sub SelectLetterToImageIgnoresAClickBeforeTheNextWord()
        Dim f As Form = Open(New SelectLetterToImage)
        Spell(f, CType(Field(f, "m_WordData"), WordDataClass).word.ToLower())
        ' Once NewGameTimer runs, a letter click must leave it running.
        Pump(8000, Function() Timer(f, "NewGameTimer").Enabled)
        ClickText(f, CType(Field(f, "m_Letters"), List(Of SpriteClass))(0))
        Assert.True(Timer(f, "NewGameTimer").Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub CrosswordPreviewsAWordAfterAResizeAndFlagsItsWrap()
        Dim f As Form = Open(New CrosswordGame)
        Dim lCross As Crossword = Field(f, "m_Cross")
        ' The word is built by hand, and each of its four characters is also copied into m_Letter.
        Dim lWord As New WordDataClass
        lWord.word = "CATS"
        For i As Integer = 0 To 3
            lWord.m_Letter(i) = lWord.word(i)
        Next
        ' The grid is cleaned first, so only the cells set below shape the word's path.
        lCross.CleanGrid()
        ' Down from the picture cell at row 0, column 7; the turn at column 7 of row 1 sends the
        ' word right, off the edge after column 8.
        lCross.gGridIndex = 7
        lCross.gWordHDir = False
        ' Index 7 + gCols is the cell one row down in column 7, since cells are stored row by row.
        lCross.gCrossGrid(7 + lCross.gCols).isTurnRight = True
        ' Passing the current width and height recomputes the layout as a resize would.
        lCross.ChangeSize(lCross.gWidth, lCross.gHeight)
        Using g As Graphics = f.CreateGraphics()
            lCross.DrawCurrentWord(g, lWord)
        End Using
        ' gWordPosOK turns False because the word runs off the grid's edge.
        Assert.False(lCross.gWordPosOK)
        Done(f)
    End Sub

    <Fact>
    Public Sub SelectLetterToImageScalesTheWordToTheScreen()
        Init()
        Dim lHPerc As Single = g_HPerc
        ' g_HPerc is set to 0.5 only while the game opens; at that scale the word's text is
        ' expected at size 75.
        g_HPerc = 0.5F
        Dim f As Form = Open(New SelectLetterToImage)
        g_HPerc = lHPerc
        Assert.Equal(75, CType(Field(f, "m_Image"), SpriteClass).GetTextFontSize())
        Done(f)
    End Sub

    <Fact>
    Public Sub WordDataKeepsTheWordWhenItsImageIsLoadedAgain()
        Dim f As Form = Open(New SelectLetterToImage)
        Dim lWord As WordDataClass = Field(f, "m_WordData")
        Dim lCopy As New WordDataClass
        ' A second Copy with True loads the image again over the first, and the word and its
        ' letters must survive that.
        lCopy.Copy(lWord, True)
        lCopy.Copy(lWord, True)
        Assert.NotNull(lCopy.imagePic)
        Assert.Equal(lWord.word, lCopy.word)
        Assert.Equal(lWord.m_Letter(0), lCopy.m_Letter(0))
        lCopy.CleanUp()
        Done(f)
    End Sub

    <Fact>
    Public Sub WordSearchFindsEveryHiddenWord()
        Dim f As Form = Open(New WordSearch)
        Dim lGrid() As CrossGridData = CType(Field(f, "m_Cross"), Crossword).gCrossGrid
        Dim lFiller As CrossGridData = Array.Find(lGrid, Function(c) c.isTemp)
        ' A filler cell (isTemp) is part of no word: clicking it turns it red and leaves it
        ' unselected.
        Click(f, lFiller.X + lFiller.w / 2, lFiller.Y + lFiller.h / 2)
        Assert.Equal(Color.Red, lFiller.bgColor)
        Assert.False(lFiller.isSelected)
        Pump(300)
        ' The cells to click are the letters of a hidden word (headId(0) not -1) that are not
        ' hidden-image cells.
        For Each lCell As CrossGridData In Array.FindAll(lGrid, Function(c) c.type = "letter" AndAlso c.headId(0) <> -1 AndAlso Not c.isHiddenImage)
            Click(f, lCell.X + lCell.w / 2, lCell.Y + lCell.h / 2)
        Next
        Pump(15000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

    <Fact>
    Public Sub SelectImageToWordTakesTheNamedPicture()
        Dim f As Form = Open(New SelectImageToWord)
        ' Waiting for AnimTimer to stop first means a stopped timer after the wrong click shows
        ' that click was refused.
        Pump(5000, Function() Not Timer(f, "AnimTimer").Enabled)
        Dim lImages As List(Of SpriteClass) = Field(f, "m_Images")
        ' The picture with m_ID 0 is the wrong one and m_ID 1 is the named one.
        Dim lWrong As SpriteClass = lImages.Find(Function(s) s.m_ID = 0)
        Click(f, lWrong.GetMiddleX(), lWrong.GetMiddleY())
        Assert.False(Timer(f, "AnimTimer").Enabled)
        Dim lRight As SpriteClass = lImages.Find(Function(s) s.m_ID = 1)
        Click(f, lRight.GetMiddleX(), lRight.GetMiddleY())
        Pump(3000, Function() Not lWrong.m_bVisible)
        ' After the right pick, the wrong picture hides and the right one is centred within a
        ' pixel of the client area's middle.
        Assert.InRange(lRight.GetMiddleX(), f.ClientRectangle.Width / 2 - 1, f.ClientRectangle.Width / 2 + 1)
        Pump(8000, Function() Stars(f) > 0)
        Assert.Equal(1, Stars(f))
        Done(f)
    End Sub

End Class
