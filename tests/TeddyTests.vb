''' <summary>
''' The teddy mix, ids 0 to 8: each game, opened as StartGame opens it, takes a right move and
''' refuses a wrong one by its rule.
''' </summary>
Public Class TeddyTests

    ''' <summary>Carries the grabbed sprite to (aX, aY) and clicks there.</summary>
    Private Sub DropAt(ByVal aForm As Form, ByVal aX As Single, ByVal aY As Single)
        ' Moving first brings the grabbed sprite to the drop point, and the click then lands on
        ' that same spot.
        Mouse(aForm, "MouseMove", aX, aY)
        Click(aForm, aX, aY)
    End Sub

    <Fact>
    Public Sub TeddySortWinsWhenEveryItemIsInItsBox()
        Dim f = Open(New TeddySort With {.m_ThemeIndex = 2})
        Assert.Equal("wild", f.m_ThemeName)
        Dim lBoxes As List(Of SpriteClass) = Field(f, "m_Boxes")
        Dim lItems As List(Of SpriteClass) = Field(f, "m_Images")
        Dim lItem As SpriteClass = lItems(0)
        Dim lOld As RectangleF = lItem.m_Rect
        Hit(f, lItem)
        ' Any box whose text differs from the item's is a wrong target; Find takes the first one,
        ' so the theme needs at least two box texts.
        Dim lWrong As SpriteClass = lBoxes.Find(Function(b) b.m_Text <> lItem.m_Text)
        DropAt(f, lWrong.GetMiddleX(), lWrong.GetMiddleY())
        ' A refused drop plays the wrong sound and leaves the item visible, exactly back at the
        ' rectangle it had before it was grabbed.
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.True(lItem.m_bVisible)
        Assert.Equal(lOld, lItem.m_Rect)
        ' Iterating over a snapshot keeps the loop's order even if the game edits m_Images as
        ' items are placed.
        For Each lItem In lItems.ToArray()
            Hit(f, lItem)
            ' Each item goes to the first box with the same text, and a right drop hides it.
            Hit(f, lBoxes.Find(Function(b) b.m_Text = lItem.m_Text))
            Assert.False(lItem.m_bVisible)
        Next
        ' Once every item is hidden, the game has won the round and armed its new-game timer.
        Assert.True(f.NewGameTimer.Enabled)
        Done(f)
    End Sub

    <Fact>
    Public Sub TeddyDesignerPlacesAPictureAndDeletesItOnTheFrame()
        Dim f = Open(New TeddyDesigner With {.m_ThemeIndex = 0})
        Dim lPlaced As List(Of SpriteClass) = Field(f, "m_PlacedImages")
        ' The picked sprite is item 0 of entry 1 of m_CatAllList.
        Hit(f, Field(f, "m_CatAllList")(1)(0))
        ' An empty m_Grabbed after the drop means the picture was placed, and its one placed copy
        ' must cover the drop point.
        DropAt(f, 800, 300)
        Assert.Null(Field(f, "m_Grabbed"))
        Assert.Equal(1, lPlaced.Count)
        Assert.True(lPlaced(0).IsUnder(800, 300))
        Hit(f, lPlaced(0))
        Assert.Same(lPlaced(0), Field(f, "m_Grabbed"))
        ' Dropping a grabbed placed picture 5 pixels above the client area's bottom edge deletes
        ' it rather than moving it.
        DropAt(f, 800, f.ClientRectangle.Height - 5)
        Assert.Empty(lPlaced)
        Done(f)
    End Sub

    <Fact>
    Public Sub TeddyDressPutsOnAndTakesOffAPiece()
        Dim f = Open(New TeddyDress)
        ' Entry 0 of m_PlacedImages is the head slot, and GetNumFrames counts what it wears: 1
        ' with a head on, 0 after it comes off.
        Dim lHead As SpriteClass = Field(f, "m_PlacedImages")(0)
        Hit(f, Field(f, "m_HeadImages")(0))
        Assert.Equal(1, lHead.GetNumFrames())
        Click(f, lHead.m_Rect.X + 5, lHead.m_Rect.Bottom - 5) ' transparent: stays on
        Assert.Equal(1, lHead.GetNumFrames())
        ' The middle of the head, 20 pixels below its top, is an opaque point, so this click takes
        ' the piece off.
        Click(f, lHead.GetMiddleX(), lHead.m_Rect.Y + 20)
        Assert.Equal(0, lHead.GetNumFrames())
        ' Thumbnail i shows background i, by name, and the last one goes back to dressing.
        Hit(f, Field(f, "m_BgFrame"))
        Dim lSmall As List(Of SpriteClass) = Field(f, "m_SmallBgImages")
        Hit(f, lSmall(1))
        ' Index 1 loads a path ending in bg02.png, so the file number is the index plus one,
        ' written with two digits.
        Assert.EndsWith("bg02.png", Field(f, "m_Background").m_Path)
        ' The last thumbnail is no background; choosing it sets m_DressMode back to True.
        Hit(f, lSmall(lSmall.Count - 1))
        Assert.True(Field(f, "m_DressMode"))
        Done(f)
    End Sub

    <Fact>
    Public Sub TeddyTrainTakesTheWagonsInChainOrder()
        Dim f = Open(New TeddyTrain)
        ' Pumping until m_WagonIndex reads 0 makes sure the chain starts at wagon 0 before any
        ' drag.
        Pump(10000, Function() Field(f, "m_WagonIndex") = 0)
        Dim lWagons As List(Of SpriteClass) = Field(f, "m_WagonList")
        Dim lDrop As Rectangle = Field(f, "m_DropRect")
        Dim lTrainX As Single = Field(f, "m_Train").m_Rect.X
        Hit(f, lWagons(1))
        DropAt(f, lDrop.X + lDrop.Width / 2, lDrop.Y + lDrop.Height / 2)
        Assert.True(f.m_WrongSnd.IsPlaying())
        Assert.True(lWagons(1).m_bActive)
        ' Wagon 1 is out of turn, so it stays active and snaps back to m_DataRect's location;
        ' Point.Round makes the float location comparable.
        Assert.Equal(lWagons(1).m_DataRect.Location, Point.Round(lWagons(1).m_Rect.Location))
        Hit(f, lWagons(0))
        DropAt(f, lDrop.X + lDrop.Width / 2, lDrop.Y + lDrop.Height / 2)
        Assert.False(lWagons(0).m_bActive)
        ' Accepting wagon 0 moves the train's stored X left by that wagon's width: a train at 500
        ' with a 120-wide wagon gives 380.
        Assert.Equal(CInt(lTrainX - lWagons(0).m_Rect.Width), Field(f, "m_Train").m_DataRect.X)
        Done(f)
    End Sub

    <Fact>
    Public Sub TeddyDesignerNextButtonFirstMirrorsThePicture()
        Dim f = Open(New TeddyDesigner With {.m_ThemeIndex = 0})
        ' The picture under test is frame 0 of slot 1's current picture, the one m_IndexList(1)
        ' selects, and it is painted in place.
        Dim lImage As Bitmap = Field(f, "m_CatAllList")(1)(Field(f, "m_IndexList")(1)).GetImage(0)
        Using g As Graphics = Graphics.FromImage(lImage)
            ' A lime left half is a mark that a horizontal mirror carries to the right edge, which
            ' is checked at the middle row.
            g.FillRectangle(Brushes.Lime, 0, 0, lImage.Width \ 2, lImage.Height)
        End Using
        Assert.NotEqual(Color.Lime.ToArgb(), lImage.GetPixel(lImage.Width - 1, lImage.Height \ 2).ToArgb())
        ' The first press of the slot's next button mirrors the picture instead of moving on.
        Hit(f, Field(f, "m_NextBtnList")(1))
        Assert.Equal(Color.Lime.ToArgb(), lImage.GetPixel(lImage.Width - 1, lImage.Height \ 2).ToArgb())
        ' Mirror and move on for every picture of the slot: the first one comes back unmirrored.
        For i As Integer = 2 To 2 * Field(f, "m_CatAllList")(1).Count
            Hit(f, Field(f, "m_NextBtnList")(1))
        Next
        Assert.Equal(Color.Lime.ToArgb(), lImage.GetPixel(0, lImage.Height \ 2).ToArgb())
        Done(f)
    End Sub

    <Fact>
    Public Sub TeddyDressPutsBackAPieceThatWasTakenOff()
        Dim f = Open(New TeddyDress)
        Dim lHeads As List(Of SpriteClass) = Field(f, "m_HeadImages")
        lHeads(1).CleanUp() : lHeads.RemoveAt(1) ' one head to choose from
        Dim lHead As SpriteClass = Field(f, "m_PlacedImages")(0)
        Hit(f, lHeads(0))
        ' Clicking the worn head takes it off, and choosing the same thumbnail again must put it
        ' back.
        Click(f, lHead.GetMiddleX(), lHead.m_Rect.Y + 20)
        Hit(f, lHeads(0))
        Assert.Equal(1, lHead.GetNumFrames())
        ' The next button must not keep the only head from being worn again.
        Hit(f, f.m_NextBtn)
        Hit(f, lHeads(0))
        Assert.Equal(1, lHead.GetNumFrames())
        Done(f)
    End Sub

    ''' <summary>Saves through the game's own save dialog, accepting its default name; returns the new files.</summary>
    Private Function SaveWithDefaultName(ByVal aForm As Form) As String()
        ' New files are found by comparing the Personal folder's contents before and after the
        ' save.
        Dim lHome As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim lOld As New List(Of String)(Directory.GetFiles(lHome))
        ' While the save dialog is up, its modal loop still runs this timer; every 200 ms it
        ' presses the accept button of the first visible modal form, and Return stops after one
        ' press.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each lF As Form In Application.OpenForms
                                   If lF.Modal AndAlso lF.Visible AndAlso lF.AcceptButton IsNot Nothing Then lF.AcceptButton.PerformClick() : Return
                               Next
                           End Sub
        t.Start()
        Invoke(aForm, "SaveForm")
        t.Stop()
        ' Only new .png files count; deleting them leaves the folder as it was for later runs.
        Dim lNew = Array.FindAll(Directory.GetFiles(lHome, "*.png"), Function(s) Not lOld.Contains(s))
        Array.ForEach(lNew, Sub(s) File.Delete(s))
        Return lNew
    End Function

    <Fact>
    Public Sub TeddyDesignerAndTeddyDressSaveUnderTheirDefaultName()
        Dim f = Open(New TeddyDesigner With {.m_ThemeIndex = 2})
        Dim lSaved = SaveWithDefaultName(f)
        Assert.Single(lSaved)
        ' With theme 2, the designer's default name contains " snowman " with a space on each
        ' side.
        Assert.Contains(" snowman ", lSaved(0))
        Done(f)
        f = Open(New TeddyDress)
        Assert.Single(SaveWithDefaultName(f))
        Done(f)
    End Sub

End Class
