''' <summary>
''' Profile files and profile names, with no data folder: each test writes to a temporary file.
''' </summary>
Public Class ProfileTests

    <Fact>
    Public Sub ChangedProfileIsSavedAndLoadedBack()
        Dim lPath As String = Path.GetTempFileName()
        Dim lProfile As New Profile()
        lProfile.m_Name = "anna"
        ' Each array gets a value unlike its default, so a field that is not saved would show up
        ' as a difference after loading.
        lProfile.m_Level(1) = 0 : lProfile.m_Capital(2) = 1 : lProfile.m_Music(0) = 0
        lProfile.m_EndMusic(3) = 0 : lProfile.m_HelpSpeech(4) = 0 : lProfile.m_MenuStopBtn(5) = 0
        lProfile.m_GameStopBtn(6) = 0 : lProfile.m_NextBtn(1) = 0 : lProfile.m_Star(2) = 0 : lProfile.m_Mascot(3) = 0
        Assert.True(lProfile.Save(lPath))
        Dim lLoaded As New Profile()
        Assert.True(lLoaded.Load(lPath))
        File.Delete(lPath)
        Assert.Equal("anna", lLoaded.m_Name)
        ' Load records the path it read from.
        Assert.Equal(lPath, lLoaded.m_Path)
        For Each lField As String In {"m_Level", "m_Capital", "m_Music", "m_EndMusic", "m_HelpSpeech", _
                                      "m_MenuStopBtn", "m_GameStopBtn", "m_NextBtn", "m_Star", "m_Mascot"}
            Assert.Equal(CType(Field(lProfile, lField), Integer()), CType(Field(lLoaded, lField), Integer()))
        Next
    End Sub

    <Fact>
    Public Sub DamagedProfileFallsBackToDefaults()
        Dim lPath As String = Path.GetTempFileName()
        ' The fourth line, "x", is not a number, which makes the file damaged.
        File.WriteAllLines(lPath, {"anna", "1", "0", "x"})
        Dim lProfile As New Profile()
        ' The level is set to 2 beforehand, so the check on 3 shows the level was reset to its
        ' default and not left as it was.
        lProfile.m_Level(0) = 2
        Assert.False(lProfile.Load(lPath))
        File.Delete(lPath)
        Assert.Equal(g_Title, lProfile.m_Name)
        Assert.Equal(3, lProfile.m_Level(0))
        Assert.Equal(0, lProfile.m_Capital(0))
        Assert.Equal(1, lProfile.m_Music(0))
    End Sub

    <Fact>
    Public Sub ProfileNameRejectsEmptyAndForbiddenCharacters()
        Assert.True(CheckCharacterInput("anna"))
        Assert.False(CheckCharacterInput(""))
        ' An empty name passes only when the second argument is True.
        Assert.True(CheckCharacterInput("", True))
        For Each lChar As Char In "!""@#£¤$%&/{([)]=}?+-\´`^~*'<>|;,:._"
            ' Each listed character is put in the middle of a valid name, and the failure message
            ' names the character.
            Assert.False(CheckCharacterInput("an" & lChar & "na"), "accepted " & lChar)
        Next
    End Sub

End Class
