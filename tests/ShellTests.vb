''' <summary>
''' The start path and the main menu's dialogs, through the program's own forms and modules. The
''' modal boxes they raise (MsgBox, InputBox) are answered by a timer, as a user would answer them.
''' </summary>
Public Class ShellTests

    ''' <summary>
    ''' Text typed into input boxes, one answer per box, in order.
    ''' </summary>
    Private m_Answers As New Queue(Of String)
    ''' <summary>
    ''' Text of each message box closed, in the order they appeared.
    ''' </summary>
    Private m_Messages As New List(Of String)

    ''' <summary>Types the next answer into an open input box, or notes and closes an open message box.</summary>
    Private Sub AnswerBoxes(ByVal sender As Object, ByVal e As EventArgs)
        ' The open forms are copied to a list, because closing a box changes Application.OpenForms
        ' while it is being looped over.
        For Each f As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If Not f.Visible Then Continue For
            ' A message box is recognised by its type name, and its text is read from a private
            ' field.
            If f.GetType().Name = "MessageBoxForm" Then
                m_Messages.Add(Field(f, "msgbox_text"))
                ' Setting DialogResult on a modal form closes it, just like pressing OK.
                f.DialogResult = DialogResult.OK
            ElseIf f.GetType() Is GetType(Form) AndAlso m_Answers.Count > 0 Then
                f.Controls.OfType(Of TextBox).First().Text = m_Answers.Dequeue()
                f.DialogResult = DialogResult.OK
            End If
        Next
    End Sub

    Private Function Answering() As Timer
        ' Polls every 100 ms while a modal box blocks the test's own code.
        Dim lTimer As New Timer With {.Interval = 100}
        AddHandler lTimer.Tick, AddressOf AnswerBoxes
        lTimer.Start()
        Return lTimer
    End Function

    ''' <summary>Makes g_Profile a fresh profile of this name, so saves go to its own file.</summary>
    Private Function UseProfile(ByVal aName As String) As String
        Init()
        ' SetDefault gives the profile this name, and the saves of the test go to the returned
        ' path.
        g_Profile.SetDefault(aName)
        Return g_Profile.m_Path
    End Function

    Private Sub RestoreProfile()
        ' Reloads the profile named after the title and records it as the last one used.
        g_Profile.Load(g_ProfilePath & g_Title & ".pro")
        g_Profile.SaveLast()
    End Sub

    <Fact>
    Public Sub CheckDataPathFindsTheShippedFolder()
        ' CheckDataPath is expected to set the title, the data and profile paths, and the
        ' alphabet.
        Assert.True(Language.CheckDataPath())
        Assert.Equal("Playroom", g_Title)
        Assert.Equal(AppPath() & "data\", g_DataPath)
        Assert.True(Directory.Exists(g_ProfilePath))
        Assert.Equal(AppPath() & "data\profiles\english\", g_ProfilePath)
        Assert.Equal(26, g_Alfabet.Count)
    End Sub

    <Fact>
    Public Sub GetLangStringGivesALineOrThePlaceholder()
        Init()
        Assert.Equal("Licence", GetLangString(30))
        Assert.Equal("Music", GetLangString(42))
        ' Id 43 has no line, so the placeholder comes back.
        Assert.Equal("STRING MISSING", GetLangString(43))
    End Sub

    <Fact>
    Public Sub MissingPathsFileIsRefused()
        Init()
        ' paths.txt is moved aside so CheckDataPath cannot find it, and moved back in Finally.
        File.Move(AppPath() & "paths.txt", AppPath() & "paths.bak")
        Dim lTimer As Timer = Answering()
        Try
            Assert.False(Language.CheckDataPath())
            ' Exactly one message must have been shown.
            Assert.Equal("Paths.txt not found. Aborting.", m_Messages.Single())
        Finally
            lTimer.Dispose()
            File.Move(AppPath() & "paths.bak", AppPath() & "paths.txt")
        End Try
    End Sub

    Private Function OpenMenu(ByVal aMenuId As Integer) As MenuForm
        Init()
        Dim lMenu As New MenuForm With {.m_MenuId = aMenuId}
        lMenu.Show()
        ' Pumping lets the menu's Load and first timers run.
        Pump(300)
        ' The title letters are made just before the licence check, so the check was reached.
        Assert.NotEmpty(CType(Field(lMenu, "m_TitleLetters"), List(Of SpriteClass)))
        Return lMenu
    End Function

    <Fact>
    Public Sub MixStaysLockedWithoutLicenceKey()
        Assert.False(File.Exists(AppPath() & "licence.key"))
        ' Reading the missing file leaves g_Licence with no key.
        g_Licence.ReadFromFile(AppPath() & "licence.key")
        Dim lMenu As MenuForm = OpenMenu(0)
        ' With no key, menu 0's mix stays locked.
        Assert.False(Field(lMenu, "m_IsOpen"))
        lMenu.Close()
        lMenu.Dispose()
    End Sub

    <Fact>
    Public Sub WrongLicenceCodeKeepsLampOffAndMixLocked()
        Init()
        Dim lForm As New LicenceForm()
        lForm.Show()
        Pump(200)
        lForm.NameText.Text = "Anna Berg"
        lForm.ExtraText.Text = "Lund"
        lForm.Code2Text.Text = "12345-WRONG"
        ' The lamp for the second code shows the same picture as the off lamp.
        Assert.Same(lForm.CodeOffPic.BackgroundImage, lForm.Code2Pic.BackgroundImage)
        Try
            ' Closing writes what was typed to licence.key and into g_Licence.
            lForm.Close()
            ' The typed code is stored as code 1.
            Assert.Equal("12345-WRONG", g_Licence.GetCode(1))
            Dim lMenu As MenuForm = OpenMenu(1)
            Assert.False(Field(lMenu, "m_IsOpen"))
            lMenu.Close()
            lMenu.Dispose()
        Finally
            lForm.Dispose()
            ' The key file is deleted and read again, so later tests see no licence.
            File.Delete(AppPath() & "licence.key")
            g_Licence.ReadFromFile(AppPath() & "licence.key")
        End Try
    End Sub

    <Fact>
    Public Sub OptionsClickChangesTheProfileAndClosingSavesIt()
        Dim lPath As String = UseProfile("optionstest")
        Dim lForm As New OptionsForm()
        lForm.Show()
        Pump(200)
        Try
            ' Row 4 is the letters mix: its music switch goes off, its level from * to 1.
            Dim lMusic As RectangleF = CType(Field(lForm, "m_MusicBtnList"), List(Of SpriteClass))(4).m_Rect
            Dim lLevel As RectangleF = CType(Field(lForm, "m_LevelBtnList"), List(Of SpriteClass))(4).m_Rect
            ' Clicks the centres of row 4's music and level buttons.
            Click(lForm, lMusic.X + lMusic.Width / 2, lMusic.Y + lMusic.Height / 2)
            Click(lForm, lLevel.X + lLevel.Width / 2, lLevel.Y + lLevel.Height / 2)
            lForm.Close()
            Dim lSaved As New Profile()
            ' A separate Profile reads the file, so the check is against what was saved, not
            ' against g_Profile.
            Assert.True(lSaved.Load(lPath))
            Assert.Equal(0, lSaved.m_Music(4))
            Assert.Equal(0, lSaved.m_Level(4))
            ' Row 3 keeps music on, so only row 4 changed.
            Assert.Equal(1, lSaved.m_Music(3))
        Finally
            lForm.Dispose()
            File.Delete(lPath)
            RestoreProfile()
        End Try
    End Sub

    <Fact>
    Public Sub ProfileIsAddedRefusedChosenAndDeleted()
        Init()
        Dim lPath As String = g_ProfilePath & "anna.pro"
        Dim lForm As New ProfileForm()
        lForm.Show()
        Pump(200)
        Dim lTimer As Timer = Answering()
        Try
            ' Names tried: empty, one with a slash, "anna" twice, and the title's own name.
            For Each lName As String In {"", "an/na", "anna", "anna", g_Title}
                m_Answers.Enqueue(lName)
                Invoke(lForm, "AddPic_Click", lForm, EventArgs.Empty)
            Next
            ' The empty name and the slashed name each get message 4. The second "anna" and the
            ' title's name each get message 5. Only the first "anna" is added.
            Assert.Equal({GetLangString(4), GetLangString(4), GetLangString(5), GetLangString(5)}, m_Messages)
            Assert.True(File.Exists(lPath))
            Assert.Contains("anna", lForm.ProfileList.Items.Cast(Of String))

            lForm.ProfileList.Text = "anna"
            Invoke(lForm, "OKPic_Click", lForm, EventArgs.Empty)
            Assert.Equal("anna", g_Profile.m_Name)
            ' Choosing a profile also records it as the last one used.
            Assert.Equal("anna", g_Profile.LoadLast())

            lForm = New ProfileForm()
            lForm.Show()
            Pump(200)
            lForm.ProfileList.Text = g_Title
            ' Deleting the title's own profile is refused, so its file remains.
            Invoke(lForm, "DelPic_Click", lForm, EventArgs.Empty)
            Assert.True(File.Exists(g_ProfilePath & g_Title & ".pro"))
            lForm.ProfileList.Text = "anna"
            Invoke(lForm, "DelPic_Click", lForm, EventArgs.Empty)
            ' Deleting "anna" removes both its file and its entry in the list.
            Assert.False(File.Exists(lPath))
            Assert.DoesNotContain("anna", lForm.ProfileList.Items.Cast(Of String))
        Finally
            lTimer.Dispose()
            lForm.Close()
            lForm.Dispose()
            ' Deleting again is harmless if the file is already gone, and keeps later runs from
            ' finding a stale profile.
            File.Delete(lPath)
            RestoreProfile()
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsItsHeadingsAndStopCloses()
        Init()
        Dim lForm As New AboutForm()
        lForm.Show()
        Pump(200)
        Try
            Assert.Equal(GetLangString(38), lForm.PedagogyHeader.Text)
            Assert.Equal(GetLangString(42), lForm.MusicHeader.Text)
            ' The labels' font must still draw once Load is over.
            Using lBitmap As New Bitmap(200, 50), lGraphics As Graphics = Graphics.FromImage(lBitmap)
                lGraphics.DrawString(lForm.MusicHeader.Text, lForm.MusicHeader.Font, Brushes.Black, 0, 0)
            End Using
            ' Stop is expected to hide the form.
            Invoke(lForm, "StopBtn_Click", lForm, EventArgs.Empty)
            Assert.False(lForm.Visible)
        Finally
            lForm.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub MusicOffButtonPlaysTheIntro()
        Dim lPath As String = UseProfile("musictest")
        ' Music for mix 0 is off, so the menu shows its music-off button.
        g_Profile.m_Music(0) = 0
        Dim lMenu As New MainMenuForm()
        lMenu.Show()
        Pump(200)
        Try
            lMenu.MusicOffBtn.PerformClick()
            ' Pressing the button starts the intro music and hides the button.
            Assert.True(CType(Field(lMenu, "m_IntroMusic"), MMedia).IsPlaying())
            Assert.False(lMenu.MusicOffBtn.Visible)
            Dim lSaved As New Profile()
            Assert.True(lSaved.Load(lPath))
            ' The choice is saved at once: the file now has music on for mix 0.
            Assert.Equal(1, lSaved.m_Music(0))
        Finally
            lMenu.Close()
            lMenu.Dispose()
            File.Delete(lPath)
            RestoreProfile()
        End Try
    End Sub

End Class
