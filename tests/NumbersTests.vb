''' <summary>
''' The numbers mix, ids 18 to 26: each game, opened as StartGame opens it, wins a round by its rule
''' and refuses a wrong answer; then one test for each gap mended in these games.
''' </summary>
Public Class NumbersTests

    Private Function Num(ByVal aForm As Form, ByVal aNumber As Integer) As Object
        ' The number buttons are 0-based, so number n is at n - 1. For example, Num(f, 3) gives
        ' item 2.
        Return Field(aForm, "m_InterfaceNumbers")(aNumber - 1)
    End Function

    Private Function Wrong(ByVal aForm As Form) As Boolean
        Return Field(aForm, "m_WrongSnd").IsPlaying()
    End Function

    ''' <summary>Waits until the round's star is lit.</summary>
    Private Function Starred(ByVal aForm As Form, ByVal aMs As Integer) As Boolean
        ' A star index of 1 is read as the round's star being lit. It is read again after the
        ' wait, so a timeout gives False.
        Pump(aMs, Function() Field(aForm, "m_StarIndex") = 1)
        Return Field(aForm, "m_StarIndex") = 1
    End Function

    <Fact>
    Public Sub TypeANumberLaysOutTheCountThenAStar()
        Dim f = Open(New TypeANumber)
        Hit(f, Num(f, 3))
        Hit(f, Num(f, 5)) ' ignored while counting
        ' Only the first number counts: 3 images, not 5.
        Assert.Equal(3, Field(f, "m_Images").Count)
        Assert.True(Starred(f, 12000))
        ' Image index 2 is the third and last, shown by the end of the count.
        Assert.True(Field(f, "m_Images")(2).m_bVisible)
        Done(f)
    End Sub

    <Fact>
    Public Sub HowManyLightsTheRightCount()
        Dim f = Open(New HowMany)
        Dim n As Integer = Field(f, "m_Images").Count
        ' n Mod 9 + 1 gives another number in 1 to 9 for any n from 1 to 9. For example, 4 gives 5
        ' and 9 wraps to 1.
        Hit(f, Num(f, n Mod 9 + 1))
        Assert.True(Wrong(f))
        ' A wrong count must not start the animation.
        Assert.False(f.AnimTimer.Enabled)
        Hit(f, Num(f, n))
        Assert.True(Starred(f, 8000))
        Assert.Equal(0, Field(f, "m_BigNumber").GetFrame())
        Done(f)
    End Sub

    <Fact>
    Public Sub CountAndShowPaintsEachSectionThenEnds()
        Dim f = Open(New CountAndShow)
        Dim lList As List(Of Integer) = Field(f, "m_NumberList")
        ' The number after the first section's, with 9 wrapping to 1, is never the right answer.
        Hit(f, Num(f, If(lList(0) = 9, 1, lList(0) + 1)))
        Assert.True(Wrong(f))
        ' After a wrong answer the game stays on the first section.
        Assert.Equal(0, Field(f, "m_NumberIndex"))
        ' The picture has three sections, each answered with its own number from m_NumberList.
        For i As Integer = 0 To 2
            Hit(f, Num(f, lList(i)))
        Next
        Assert.True(Field(f, "m_Image").IsLastFrame())
        ' When the picture is done, the index drops back to 0 for the next one.
        Pump(3000, Function() Field(f, "m_NumberIndex") = 0)
        Assert.Equal(0, Field(f, "m_NumberIndex")) ' the next picture
        Done(f)
    End Sub

    <Fact>
    Public Sub NumberRacingOpensTheGateForEachRightPlate()
        Dim f = Open(New NumberRacing)
        ' A plate number different from the current one, using the same wrap-around as in HowMany.
        Dim lWrong As Integer = Field(f, "m_CurrentNum") Mod 9 + 1
        Hit(f, Num(f, lWrong))
        Assert.True(Wrong(f))
        For i As Integer = 0 To 3
            ' Four cars are answered in order, and m_CurrentCar follows the loop counter.
            Assert.Equal(i, Field(f, "m_CurrentCar"))
            Hit(f, Num(f, Field(f, "m_CurrentNum")))
        Next
        ' An m_CurrentNum of -1 is read as no car left to answer.
        Assert.Equal(-1, Field(f, "m_CurrentNum"))
        For Each lCar In Field(f, "m_Cars")
            ' A large speed moves the cars through quickly, so the wait stays short.
            lCar.m_XMov = 1500
        Next
        Assert.True(Starred(f, 8000)) ' every car through, no crash
        Done(f)
    End Sub

    <Fact>
    Public Sub NumberRacingCrashesAnUnansweredCar()
        Dim f = Open(New NumberRacing)
        For Each lCar In Field(f, "m_Cars")
            lCar.m_XMov = 1500
        Next
        ' With no answers given, the first fast car reaches the closed block, and no star may be
        ' lit.
        Pump(5000, Function() Field(f, "m_ClosedBlock").m_bVisible)
        Assert.True(Field(f, "m_ClosedBlock").m_bVisible)
        Assert.Equal(0, Field(f, "m_StarIndex"))
        Done(f)
    End Sub

    <Fact>
    Public Sub CountAndPaintPaintsAPartForEachRightSum()
        Dim f = Open(New CountAndPaint)
        Dim lImage = Field(f, "m_Image")
        Dim lFrame As RectangleF = Field(f, "m_Frame").m_Rect
        ' the framed picture and the sum lie between the bands, apart, above the numbers
        Assert.True(lFrame.Top > 0 AndAlso lFrame.Bottom < Num(f, 1).m_Rect.Top)
        ' The sum's rectangle starts at or right of the frame's right edge.
        Assert.True(Field(f, "m_MathRect").Left >= lFrame.Right)
        ' AnsNum Mod 8 + 1 never equals AnsNum for AnsNum of 0 or more. For example, 3 gives 4 and
        ' 8 gives 1.
        Hit(f, Num(f, Field(f, "m_AnsNum") Mod 8 + 1))
        Assert.True(Wrong(f))
        Do
            Dim lAt As Integer = lImage.GetFrame()
            Hit(f, Num(f, Field(f, "m_AnsNum")))
            ' Each right sum must move the picture on by exactly one frame, not more. The loop
            ' ends when the last frame is reached.
            Pump(2000, Function() lImage.GetFrame() > lAt)
            Assert.Equal(lAt + 1, lImage.GetFrame())
        Loop Until lImage.IsLastFrame()
        Assert.True(f.NewGameTimer.Enabled)
        ' After the win the number buttons are hidden.
        Assert.False(Num(f, 1).m_bVisible)
        Done(f)
    End Sub

    <Fact>
    Public Sub ConnectTheDotsShowsThePictureAfterTheLastDot()
        Dim f = Open(New ConnectTheDots)
        Dim lDots As List(Of SpriteClass) = Field(f, "m_PosList")
        ' More than two dots are needed so that dot index 1 is not the first dot to join, which
        ' makes hitting it wrong.
        Assert.True(lDots.Count > 2)
        Hit(f, lDots(1))
        Assert.True(Wrong(f))
        For Each lDot In lDots
            ' Each dot must lie fully inside the form's client area.
            Assert.True(f.ClientRectangle.Contains(Rectangle.Round(lDot.m_Rect)))
            Hit(f, lDot)
        Next
        Assert.True(Field(f, "m_Image").m_bVisible)
        ' After the picture is shown, drawing the lines stops within 3 s.
        Pump(3000, Function() Not Field(f, "m_bDrawLines"))
        Assert.False(Field(f, "m_bDrawLines"))
        Done(f)
    End Sub

    <Fact>
    Public Sub IcelandCountAnimatesTheRightCountThenAStar()
        Dim f = Open(New IcelandCount)
        Dim n As Integer = Field(f, "m_Images").Count
        Hit(f, Num(f, n Mod 9 + 1))
        Assert.True(Wrong(f))
        Assert.False(f.AnimTimer.Enabled)
        Hit(f, Num(f, n))
        Assert.True(Starred(f, 15000))
        ' n - 1 is the last image, which must have played to its last frame.
        Assert.True(Field(f, "m_Images")(n - 1).IsLastFrame())
        Done(f)
    End Sub

    <Fact>
    Public Sub CountWithImagesLightsTheAnswer()
        Dim f = Open(New CountWithImages)
        Dim n As Integer = Field(f, "m_CorrectNum")
        ' The same wrap-around gives a wrong number, and the answer number must stay hidden until
        ' the right one.
        Hit(f, Num(f, n Mod 9 + 1))
        Assert.True(Wrong(f))
        Assert.False(Field(f, "m_AnsNumber").m_bVisible)
        Hit(f, Num(f, n))
        Assert.True(Field(f, "m_AnsNumber").m_bVisible)
        Assert.True(Starred(f, 8000))
        Done(f)
    End Sub

    <Fact>
    Public Sub NumberWormGrowsSixPartsAndWalksOff()
        Dim f = Open(New NumberWorm)
        Dim lParts As List(Of List(Of SpriteClass)) = Field(f, "m_AllParts")
        ' Six rounds. m_FindNumList gives the count and m_FindTypeList the part for each round.
        For i As Integer = 0 To 5
            Dim n As Integer = Field(f, "m_FindNumList")(i)
            Dim lPart As Integer = Field(f, "m_FindTypeList")(i)
            Hit(f, Field(f, "m_PartBtnList")(lPart)) ' a part before its number
            Assert.True(Wrong(f))
            Hit(f, Num(f, n))
            Hit(f, Field(f, "m_PartBtnList")(lPart))
            ' After the right number, then the part button, exactly n pieces of that part are
            ' shown.
            Assert.Equal(n, lParts(lPart).FindAll(Function(s) s.m_bVisible).Count)
        Next
        Assert.True(f.AnimTimer.Enabled)
        ' A large speed makes the worm leave the screen quickly, and the test then checks that it
        ' went past the right edge.
        Field(f, "m_Worm").m_XMov = 5000
        Pump(8000, Function() f.NewGameTimer.Enabled)
        Assert.True(Field(f, "m_Worm").m_Rect.X >= f.ClientRectangle.Width)
        Done(f)
    End Sub

    ' Mended gaps

    <Fact>
    Public Sub HowManyAndIcelandCountShowTheMascotAndSpeakAClickedPicture()
        ' The same checks run on both games, each opened and closed in turn.
        For Each f As GameBaseForm In New GameBaseForm() {New HowMany, New IcelandCount}
            Open(f)
            Assert.True(Field(f, "m_Mascot").GetNumFrames() > 0)
            Hit(f, Field(f, "m_Images")(0))
            ' The clicked picture's speech media must exist and be playing.
            Dim lSpeech = Field(Field(f, "m_Images")(0), "m_SpeechMedia")
            Assert.True(lSpeech IsNot Nothing AndAlso lSpeech.IsPlaying())
            Done(f)
        Next
    End Sub

    <Fact>
    Public Sub CountAndShowAndCountAndPaintTakeFramesInNameOrder()
        For Each f As GameBaseForm In New GameBaseForm() {New CountAndShow, New CountAndPaint}
            Open(f)
            Dim lTheme As String = Field(f, "m_ThemePath")
            ' The frames are loaded from the theme files whose names start with the theme name.
            Dim lFiles() As String = Directory.GetFiles(lTheme, Field(f, "m_ThemeName") & "*.png")
            ' Ordinal order, case ignored. For example, "t1.png", "t10.png", "t2.png" sort in that
            ' order because "." comes before "0".
            Array.Sort(lFiles, StringComparer.OrdinalIgnoreCase)
            Dim lImage = Field(f, "m_Image")
            For i As Integer = 0 To lFiles.Length - 1
                Using b As New Bitmap(lFiles(i))
                    ' Frame i must show the same centre pixel as the i-th file in that order.
                    Assert.Equal(b.GetPixel(b.Width \ 2, b.Height \ 2), lImage.GetImage(i).GetPixel(lImage.GetImage(i).Width \ 2, lImage.GetImage(i).Height \ 2))
                End Using
            Next
            Done(f)
        Next
    End Sub

    <Fact>
    Public Sub TypeANumberNextEndsTheCount()
        Dim f = Open(New TypeANumber)
        Hit(f, Num(f, 3))
        Hit(f, f.m_NextBtn)
        ' Next in the middle of a count must stop the animation.
        Assert.False(f.AnimTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub NumberWormNextAsksTheNewWormFromItsFirstPart()
        Dim f = Open(New NumberWorm)
        ' Two parts are answered before Next, so the new worm must start again from its first
        ' part.
        For i As Integer = 0 To 1
            Hit(f, Num(f, Field(f, "m_FindNumList")(i)))
            Hit(f, Field(f, "m_PartBtnList")(Field(f, "m_FindTypeList")(i)))
        Next
        Hit(f, f.m_NextBtn)
        Dim n As Integer = Field(f, "m_FindNumList")(0)
        Dim lPart As Integer = Field(f, "m_FindTypeList")(0)
        Hit(f, Num(f, n))
        Hit(f, Field(f, "m_PartBtnList")(lPart))
        Assert.Equal(n, CType(Field(f, "m_AllParts"), List(Of List(Of SpriteClass)))(lPart).FindAll(Function(s) s.m_bVisible).Count)
        Done(f)
    End Sub

    <Fact>
    Public Sub ConnectTheDotsClickAfterTheLastDotLeavesTheNextWordsDots()
        Dim f = Open(New ConnectTheDots)
        For Each lDot In CType(Field(f, "m_PosList"), List(Of SpriteClass))
            Hit(f, lDot)
        Next
        ' Waits up to 4 s for the new-game timer's Tag to read 3 before the extra click.
        Pump(4000, Function() f.NewGameTimer.Tag = 3)
        Click(f, f.ClientRectangle.Width \ 2, f.ClientRectangle.Height \ 2) ' again, in the pause
        Pump(5000, Function() Field(f, "m_bDrawLines"))
        Assert.True(Field(f, "m_bDrawLines")) ' the next word
        ' One more second passes, and the new word's lines must still be drawn.
        Pump(1000)
        Assert.True(Field(f, "m_bDrawLines")) ' its dots still shown
        Done(f)
    End Sub

End Class
