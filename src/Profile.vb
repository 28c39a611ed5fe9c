' Holds one player profile as a name, a file path and ten lists of settings, saved as a line-based
' UTF-8 text file. SetDefault fills every entry with starting values and builds the path from the
' profile folder and the name. Load and Save use the same fixed line order, so their loops must
' stay in step. LoadLast and SaveLast keep only the current profile's name, in profile.txt in the
' same folder.
Imports System.IO
Imports System.Text

Public Class Profile
    Public m_Name As String
    Public m_Path As String
    Const NUM_OPT As Integer = 6

    ''' <summary>
    ''' Each array has upper bound NUM_OPT, so it holds seven entries, indexes 0 through 6.
    ''' </summary>
    Public m_Level(NUM_OPT) As Integer
    Public m_Capital(NUM_OPT) As Integer
    Public m_Music(NUM_OPT) As Integer
    Public m_EndMusic(NUM_OPT) As Integer
    Public m_HelpSpeech(NUM_OPT) As Integer
    Public m_MenuStopBtn(NUM_OPT) As Integer
    Public m_GameStopBtn(NUM_OPT) As Integer
    Public m_NextBtn(NUM_OPT) As Integer
    Public m_Star(NUM_OPT) As Integer
    Public m_Mascot(NUM_OPT) As Integer

    Sub New()
        SetDefault()
    End Sub

    Public Sub SetDefault(Optional ByVal aName As String = "")
        Dim i As Integer

        m_Name = g_Title
        ' With an empty argument the name stays g_Title, so the constructor yields the profile
        ' file g_Title + ".pro".
        If (aName.Length > 0) Then m_Name = aName
        m_Path = g_ProfilePath + m_Name + ".pro"

        For i = 0 To NUM_OPT
            m_Level(i) = 3
            m_Capital(i) = 0
            m_Music(i) = 1
            m_EndMusic(i) = 1
            m_HelpSpeech(i) = 1
            m_MenuStopBtn(i) = 1
            m_GameStopBtn(i) = 1
            m_NextBtn(i) = 1
            m_Star(i) = 1
            m_Mascot(i) = 1
        Next
    End Sub

    Public Function Load(ByVal aFilePath As String) As Boolean
        Dim fi As New FileInfo(aFilePath)
        Dim sr As StreamReader
        Dim i As Integer
        Dim ex As Exception

        ' A missing file returns False before anything changes, so the current values remain.
        If (fi.Exists = False) Then Return False

        Try
            sr = New StreamReader(fi.FullName, System.Text.Encoding.UTF8)
            m_Name = sr.ReadLine()
            ' m_Path takes the path passed in, not one rebuilt from the name read on the first
            ' line.
            m_Path = aFilePath

            For i = 0 To NUM_OPT
                m_Level(i) = CInt(sr.ReadLine())
                m_Capital(i) = CInt(sr.ReadLine())
                m_Music(i) = CInt(sr.ReadLine())
                m_EndMusic(i) = CInt(sr.ReadLine())
                m_HelpSpeech(i) = CInt(sr.ReadLine())
                m_MenuStopBtn(i) = CInt(sr.ReadLine())
                m_GameStopBtn(i) = CInt(sr.ReadLine())
                m_NextBtn(i) = CInt(sr.ReadLine())
                m_Star(i) = CInt(sr.ReadLine())
                m_Mascot(i) = CInt(sr.ReadLine())
            Next

            sr.Close()
            sr.Dispose()
        Catch ex
            If sr IsNot Nothing Then sr.Close()

            ' Any read or parse failure resets the whole profile to defaults and discards values
            ' already read, so no partly loaded state remains.
            SetDefault()
            Return False
        End Try
        Return True
    End Function

    Public Function Save(ByVal aFilePath As String) As Boolean
        Dim sw As StreamWriter
        Dim i As Integer

        Try
            ' False as the second argument overwrites an existing file instead of appending to it.
            sw = New StreamWriter(aFilePath, False, System.Text.Encoding.UTF8)
            sw.WriteLine(m_Name)

            For i = 0 To NUM_OPT
                sw.WriteLine(m_Level(i))
                sw.WriteLine(m_Capital(i))
                sw.WriteLine(m_Music(i))
                sw.WriteLine(m_EndMusic(i))
                sw.WriteLine(m_HelpSpeech(i))
                sw.WriteLine(m_MenuStopBtn(i))
                sw.WriteLine(m_GameStopBtn(i))
                sw.WriteLine(m_NextBtn(i))
                sw.WriteLine(m_Star(i))
                sw.WriteLine(m_Mascot(i))
            Next

            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    Public Function LoadLast() As String
        Dim sr As StreamReader

        Try
            sr = New StreamReader(g_ProfilePath + "profile.txt", System.Text.Encoding.UTF8)
            ' Only the first line is used. An empty file yields Nothing, and a missing or
            ' unreadable file falls back to g_Title.
            Dim Name As String = sr.ReadLine()
            sr.Close()
            sr.Dispose()
            Return Name
        Catch ex As Exception
            Return g_Title
        End Try
    End Function

    Public Function SaveLast() As Boolean
        Dim sw As StreamWriter

        Try
            sw = New StreamWriter(g_ProfilePath + "profile.txt", False, System.Text.Encoding.UTF8)
            sw.WriteLine(m_Name)
            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
