''' <summary>
''' The drawing program, id 15, opened as StartGame opens it: each tool driven through its buttons,
''' the dialogs answered from a timer that ticks inside their modal loop.
''' </summary>
Public Class PaintTests

    Private Function Area(ByVal aForm As Form) As Rectangle
        ' The drawing area in form coordinates, which Stroke and the clicks add to their area
        ' coordinates.
        Return Field(aForm, "m_DrawArea")
    End Function

    Private Function Frame(ByVal aForm As Form, ByVal aIndex As Integer) As Bitmap
        ' A frame's bitmap, or Nothing while the frame has never been drawn on.
        Return CType(Field(aForm, "m_DrawImage"), Bitmap())(aIndex)
    End Function

    ''' <summary>
    ''' Support.Hit is named in full because this overload takes its name.
    ''' </summary>
    Private Sub Hit(ByVal aForm As Form, ByVal aList As String, ByVal aIndex As Integer)
        Support.Hit(aForm, CType(Field(aForm, aList), List(Of SpriteClass))(aIndex))
    End Sub

    ''' <summary>A brush stroke between two points of the drawing area, in area coordinates.</summary>
    Private Sub Stroke(ByVal aForm As Form, ByVal aX1 As Integer, ByVal aY1 As Integer, ByVal aX2 As Integer, ByVal aY2 As Integer)
        ' The points are moved by the area's origin. For example, with the area at (50, 40), the
        ' stroke (100, 100) to (300, 100) becomes a press at (150, 140) and a release at (350,
        ' 140).
        Dim a As Rectangle = Area(aForm)
        Mouse(aForm, "MouseDown", a.X + aX1, a.Y + aY1)
        Mouse(aForm, "MouseMove", a.X + aX2, a.Y + aY2)
        Mouse(aForm, "MouseUp", a.X + aX2, a.Y + aY2)
    End Sub

    ''' <summary>Runs aAct on the next modal dialog that opens (a nested one included), then ends it with aResult.</summary>
    Private Sub Answer(ByVal aAct As Action(Of Form), Optional ByVal aResult As DialogResult = DialogResult.None)
        ' Modal forms already open are recorded, so only a dialog opened after this call is
        ' answered, and an outer dialog is skipped by a nested Answer.
        Dim lOld As New List(Of Form)
        For Each lF As Form In Application.OpenForms
            If lF.Modal Then lOld.Add(lF)
        Next
        ' The dialog's own modal loop keeps dispatching messages, so this timer still ticks while
        ' the call that opened the dialog is blocked.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each lF As Form In Application.OpenForms
                                   ' The timer stops before aAct runs, so the act cannot be
                                   ' repeated on a later tick. Setting a DialogResult other than
                                   ' None closes a modal form, while None leaves it open.
                                   If lF.Modal AndAlso lF.Visible AndAlso Not lOld.Contains(lF) Then t.Stop() : aAct(lF) : lF.DialogResult = aResult : Return
                               Next
                           End Sub
        t.Start()
    End Sub

    Private Sub SaveAs(ByVal aForm As Form, ByVal aName As String)
        ' The answer is armed before the button is hit, because the name dialog blocks inside the
        ' hit.
        Answer(Sub(d) CType(d, PaintAndMoreText).TextInput.Text = aName, DialogResult.OK)
        Hit(aForm, "m_FunctionButtons", 0)
    End Sub

    Private Function Scenes() As String
        ' The scene folder for the current language, written with forward slashes.
        Return g_DataPath.Replace("\", "/") & "paintandmore/" & g_Lang & "/"
    End Function

    Private Function White(ByVal aBmp As Bitmap, ByVal aX As Integer, ByVal aY As Integer) As Boolean
        ' Colours are compared as ARGB values, because Color equality also compares how a colour
        ' was made, not only its value.
        Return aBmp.GetPixel(aX, aY).ToArgb() = Color.White.ToArgb()
    End Function

    <Fact>
    Public Sub StrokeDrawsIntoTheShownFrame()
        Dim f = Open(New PaintAndMore)
        Stroke(f, 100, 100, 300, 100)
        ' A point on the stroke is drawn, a point 100 below it stays white, and the second frame
        ' is never created.
        Assert.False(White(Frame(f, 0), 200, 100))
        Assert.True(White(Frame(f, 0), 200, 200))
        Assert.Null(Frame(f, 1))
        Done(f)
    End Sub

    <Fact>
    Public Sub FillRecoloursTheEnclosedAreaAndStopsAtALine()
        Dim f = Open(New PaintAndMore)
        Dim h As Integer = Area(f).Height
        ' A vertical line at x 300 from row 1 to row h - 2 divides the area.
        Stroke(f, 300, 1, 300, h - 2)
        Hit(f, "m_MainButtons", 1) : Hit(f, "m_ColorButtons", 2)
        ' The expected fill colour is read from the colour button's own picture at (20, 20).
        Dim lRed As Integer = CType(Field(f, "m_ColorButtons"), List(Of SpriteClass))(2).GetPixelColor(20, 20).ToArgb()
        Click(f, Area(f).X + 100, Area(f).Y + 300)
        Dim b As Bitmap = Frame(f, 0)
        For Each p As Point In {New Point(0, 0), New Point(100, 300), New Point(280, h - 1)}
            Assert.Equal(lRed, b.GetPixel(p.X, p.Y).ToArgb())
        Next
        ' The pixels checked are one on the line and two right of it.
        Assert.Equal(Color.Black.ToArgb(), b.GetPixel(300, h \ 2).ToArgb())
        Assert.True(White(b, 320, h \ 2) And White(b, b.Width - 1, 0))
        Done(f)
    End Sub

    <Fact>
    Public Sub UndoTakesBackAnAnimationThenAStroke()
        Dim f = Open(New PaintAndMore)
        ' The picker is answered by clicking the centre of its first animation. The result is left
        ' as None, so the result alone does not close the picker.
        Answer(Sub(d)
                   Dim r As RectangleF = CType(Field(d, "m_Anims"), List(Of SpriteClass))(0).m_Rect
                   Mouse(d, "MouseClick", r.X + r.Width / 2, r.Y + r.Height / 2)
               End Sub)
        Hit(f, "m_MainButtons", 4)
        ' Clicking the area places the chosen animation. The first undo must remove it, and the
        ' second undo, after switching back to the brush, must remove the stroke.
        Click(f, Area(f).X + 500, Area(f).Y + 300)
        Dim lAnims As List(Of SpriteClass) = Field(f, "m_Animations")
        Assert.Equal(1, lAnims.Count)
        Hit(f, "m_FunctionButtons", 2)
        Assert.Equal(0, lAnims.Count)
        Hit(f, "m_MainButtons", 0)
        Stroke(f, 100, 100, 300, 100)
        Hit(f, "m_FunctionButtons", 2)
        Assert.True(White(Frame(f, 0), 200, 100))
        Done(f)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFrame()
        Dim f = Open(New PaintAndMore)
        Stroke(f, 100, 100, 300, 100)
        ' Function button 3 is the clear button.
        Hit(f, "m_FunctionButtons", 3)
        Assert.True(White(Frame(f, 0), 200, 100))
        Done(f)
    End Sub

    <Fact>
    Public Sub SavedSceneLoadsBackWithItsFramesAndSound()
        Dim f = Open(New PaintAndMore)
        ' Scene files left over from an earlier run are deleted first.
        For Each lOld As String In Directory.GetFiles(Scenes(), "PaintTrip*") : File.Delete(lOld) : Next
        Stroke(f, 100, 100, 300, 100)
        ' The sound dialog that function button 5 opens takes the first sound. Frame button 1 then
        ' switches to the second frame for the stroke at y 400.
        Answer(Sub(d) CType(d, PaintAndMoreSounds).SoundList.SelectedIndex = 0, DialogResult.OK)
        Hit(f, "m_FunctionButtons", 5)
        Hit(f, "m_FrameButtons", 1)
        Stroke(f, 100, 400, 300, 400)
        SaveAs(f, "PaintTrip")
        ' The name of the first file in the audio folder is kept, to compare with the sound the
        ' loaded scene points to.
        Dim lSound As String = Path.GetFileName(Directory.GetFiles(Scenes() & "audio")(0))
        Done(f)
        f = Open(New PaintAndMore)
        ' A stroke is drawn before the load so the load has something to replace.
        Stroke(f, 100, 500, 300, 500)
        Answer(Sub(d)
                   Dim lList As ListBox = CType(d, PaintAndMoreLoad).FileList
                   lList.SelectedIndex = lList.Items.IndexOf("PaintTrip")
               End Sub, DialogResult.OK)
        Hit(f, "m_FunctionButtons", 1)
        ' Undo right after the load keeps the loaded frame: the copy taken before the load is gone.
        Hit(f, "m_FunctionButtons", 2)
        ' After the load, the first frame holds only the stroke at y 100 and the second only the
        ' stroke at y 400.
        Assert.False(White(Frame(f, 0), 200, 100) Or White(Frame(f, 1), 200, 400))
        Assert.True(White(Frame(f, 0), 200, 400) And White(Frame(f, 1), 200, 100))
        Assert.Equal(lSound, Path.GetFileName(CType(Field(f, "m_SndFiles"), MMedia())(0).m_Path))
        ' The next stroke goes to the frame shown (the first), not to the last one loaded.
        Stroke(f, 100, 250, 300, 250)
        Assert.False(White(Frame(f, 0), 200, 250))
        Assert.True(White(Frame(f, 1), 200, 250))
        Done(f)
        ' The saved scene files are removed after the check.
        For Each lOld As String In Directory.GetFiles(Scenes(), "PaintTrip*") : File.Delete(lOld) : Next
    End Sub

    <Fact>
    Public Sub AFailedSaveIsToldToTheUser()
        Dim f = Open(New PaintAndMore)
        ' A folder in the scene file's place makes writing it fail (access denied).
        Directory.CreateDirectory(Scenes() & "PaintFail.pam")
        Dim lTold As Boolean = False
        Answer(Sub(d)
                   CType(d, PaintAndMoreText).TextInput.Text = "PaintFail"
                   ' The nested answer catches the message shown after the failed save, so lTold
                   ' is set only if such a dialog opens.
                   Answer(Sub(m) lTold = True, DialogResult.OK)
               End Sub, DialogResult.OK)
        Hit(f, "m_FunctionButtons", 0)
        ' The blocking folder is removed before the check, so it is removed even when the
        ' assertion fails.
        Directory.Delete(Scenes() & "PaintFail.pam")
        Assert.True(lTold)
        Done(f)
    End Sub

    ''' <summary>Opens the animation picker, checks its grid (aCount animations, all inside it) and cancels it.</summary>
    Private Sub PickerHolds(ByVal aCount As Integer)
        Dim f = Open(New PaintAndMore)
        ' These are filled inside the timer's handler, and read only after Hit returns, once the
        ' picker has closed.
        Dim lAnims As List(Of SpriteClass) = Nothing, lClient As Rectangle
        Answer(Sub(d)
                   lAnims = Field(d, "m_Anims") : lClient = d.ClientRectangle
               End Sub, DialogResult.Cancel)
        Hit(f, "m_MainButtons", 4)
        Assert.Equal(aCount, lAnims.Count)
        For Each s As SpriteClass In lAnims
            Assert.True(lClient.Contains(Rectangle.Round(s.m_Rect)))
        Next
        Done(f)
    End Sub

    <Fact>
    Public Sub AnimationPickerListsEachAnimationOnceWithinItsGrid()
        Dim lDir As String = AppPath().Replace("\", "/") & "gfx/paintandmore/anim/"
        Directory.CreateDirectory(lDir & "away")
        Try
            ' Two animations, one of eleven frames (its last frame ends in 10.png), then six.
            For i As Integer = 0 To 10
                ' Eleven frames, pta0 to pta10, all copied from ball frames. Frames 9 and 10 both
                ' come from ball9.
                File.Copy(lDir & "ball" & Math.Min(i, 9) & ".png", lDir & "pta" & i & ".png")
            Next
            For Each lName As String In {"ball", "fish", "sun"}
                ' The ball, fish and sun files are moved out of the way, so the first picker sees
                ' only pta and ptb.
                For Each lFile As String In Directory.GetFiles(lDir, lName & "*") : File.Move(lFile, lDir & "away/" & Path.GetFileName(lFile)) : Next
            Next
            File.Copy(lDir & "pta0.png", lDir & "ptb0.png")
            PickerHolds(2)
            ' With those files back and a third copy, ptc, six animations are expected.
            For Each lFile As String In Directory.GetFiles(lDir & "away") : File.Move(lFile, lDir & Path.GetFileName(lFile)) : Next
            File.Copy(lDir & "pta0.png", lDir & "ptc0.png")
            PickerHolds(6)
        Finally
            ' Runs even if an assertion failed, so the folder is put back and every pt file is
            ' deleted.
            For Each lFile As String In Directory.GetFiles(lDir & "away") : File.Move(lFile, lDir & Path.GetFileName(lFile)) : Next
            Directory.Delete(lDir & "away")
            For Each lFile As String In Directory.GetFiles(lDir, "pt*") : File.Delete(lFile) : Next
        End Try
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheSceneAndItsPictures()
        Dim f = Open(New PaintAndMore)
        Hit(f, "m_FrameButtons", 1)
        SaveAs(f, "PaintGone")
        ' A scene saved with the second frame shown leaves three files whose names start with its
        ' name.
        Assert.Equal(3, Directory.GetFiles(Scenes(), "PaintGone*").Length)
        Answer(Sub(d)
                   Dim lList As ListBox = CType(d, PaintAndMoreLoad).FileList
                   lList.SelectedIndex = lList.Items.IndexOf("PaintGone")
                   ' The nested answer confirms the delete question with Yes. Refresh is only the
                   ' act it runs.
                   Answer(Sub(m) m.Refresh(), DialogResult.Yes)
                   ' The delete handler is called directly, and the load dialog is then closed
                   ' with Cancel.
                   Invoke(d, "DelPic_Click", d, EventArgs.Empty)
               End Sub, DialogResult.Cancel)
        Hit(f, "m_FunctionButtons", 1)
        Assert.Empty(Directory.GetFiles(Scenes(), "PaintGone*"))
        Done(f)
    End Sub

    <Fact>
    Public Sub RecordWritesTheProfilesSoundAndTheProgramStaysOpen()
        Dim f = Open(New PaintAndMore)
        ' The recording is written under the profile's name in the sounds folder, so a file left
        ' from earlier is deleted first.
        Dim lWav As String = g_DataPath.Replace("\", "/") & "paintandmore/sounds/" & g_Profile.m_Name & ".wav"
        File.Delete(lWav)
        Hit(f, "m_FunctionButtons", 6)
        ' The file must exceed 44 bytes, the size of a canonical WAV header, so that it holds
        ' sound data.
        Pump(5000, Function() File.Exists(lWav) AndAlso New FileInfo(lWav).Length > 44)
        Dim b() As Byte = File.ReadAllBytes(lWav)
        Assert.Equal("RIFF", Text.Encoding.ASCII.GetString(b, 0, 4))
        Assert.Equal("WAVEfmt ", Text.Encoding.ASCII.GetString(b, 8, 8))
        ' The RIFF size at offset 4 counts the whole file minus 8 bytes. For example, a 1044-byte
        ' file holds 1036.
        Assert.Equal(b.Length - 8, BitConverter.ToInt32(b, 4))
        Assert.True(f.Visible)
        Done(f)
        File.Delete(lWav)
    End Sub

End Class
