' Reads the startup settings from paths.txt, loads the chosen language's string and letter lists,
' and derives the global folder paths the rest of the program reads. CheckDataPath must run first
' and succeed. It fills g_Lang, which LoadLangList uses to locate every language file, and its
' data-folder prompt needs m_Strings to be loaded already. GetLangString maps the enum values
' below onto lines of strings.txt.
Option Strict On
Option Explicit On

Module Language
    Public g_DataPath As String = ""
    Public g_ProfilePath As String = ""
    Public g_WordListPath As String = ""
    Public g_SpeechPath As String = ""
    Public g_SpeechLetterPath As String = ""
    Public g_ImagePath As String = ""
    Public g_ImageSfxPath As String = ""
    Public g_Lang As String = ""
    Public g_Title As String = ""
    Public g_Alfabet As New List(Of String)
    Private m_Strings As New List(Of String)

    Public Function CheckDataPath() As Boolean
        Dim aPathType As String = ""
        Dim aTitle As String = ""
        Try
            Dim aReader As New System.IO.StreamReader(AppPath() & "paths.txt", System.Text.Encoding.Unicode)
            aPathType = aReader.ReadLine()
            aTitle = aReader.ReadLine()
            g_Lang = aReader.ReadLine()
            aReader.Close()
        Catch ex As Exception
            MsgBox("Paths.txt not found. Aborting.", MsgBoxStyle.Critical, "Critical Error")
            Return False
        End Try
        ' An empty title leaves g_Title as it was.
        If aTitle.Length > 0 Then
            g_Title = aTitle
        End If
        If Not System.IO.Directory.Exists(AppPath() & "lang\" & g_Lang) Then
            MsgBox("Language: " & g_Lang & " not found. Aborting.", MsgBoxStyle.Critical, "Critical Error")
            Return False
        End If
        Try
            ' The language data is loaded before the data folder check, because that prompt uses
            ' GetLangString.
            LoadLangData()
        Catch ex As Exception
            MsgBox("Language: " & g_Lang & " not found. Aborting.", MsgBoxStyle.Critical, "Critical Error")
            Return False
        End Try
        ' The path type is compared without regard to case. USER gives Documents\title, FOLDER
        ' gives the application's data folder without the title, and anything else is treated as a
        ' base folder. For example, D:\Games with title T becomes D:\Games\T\.
        If UCase(aPathType) = "USER" Then
            g_DataPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\"
            g_DataPath = g_DataPath & g_Title & "\"
        ElseIf UCase(aPathType) = "FOLDER" Then
            g_DataPath = AppPath() & "data\"
        Else
            If Not aPathType.EndsWith("\") Then
                aPathType &= "\"
            End If
            g_DataPath = aPathType & g_Title & "\"
        End If
        ' Guarantees a trailing backslash for the concatenations below.
        If Not g_DataPath.EndsWith("\") Then
            g_DataPath &= "\"
        End If
        If Not System.IO.Directory.Exists(g_DataPath) Then
            If MsgBox(GetLangString(MainStrings.CREATEDATAFOLDER) & " " & g_DataPath & " ?", MsgBoxStyle.YesNo, "Data") <> MsgBoxResult.Yes Then
                Return False
            End If
            Try
                System.IO.Directory.CreateDirectory(g_DataPath)
                ' Seeds the new folder with the contents of the application's data folder, passing
                ' False so no existing file is overwritten.
                My.Computer.FileSystem.CopyDirectory(AppPath() & "data", g_DataPath, False)
            Catch ex As Exception
                MsgBox(GetLangString(MainStrings.DATAERROR) & " (" & g_DataPath & ")", MsgBoxStyle.Critical, "Data")
                Return False
            End Try
        End If
        ' Profiles and word lists live per language under the data path; speech is per language
        ' and images are shared, both under the application folder.
        g_ProfilePath = g_DataPath & "profiles\" & g_Lang & "\"
        g_WordListPath = g_DataPath & "wordlists\" & g_Lang & "\"
        g_SpeechPath = AppPath() & "speech\" & g_Lang & "\"
        g_SpeechLetterPath = AppPath() & "speech\" & g_Lang & "\letters\"
        g_ImagePath = AppPath() & "gfx\images\"
        g_ImageSfxPath = AppPath() & "sfx\images\"
        Return True
    End Function

    Private Sub LoadLangData()
        LoadLangList(m_Strings, "strings.txt")
        LoadLangList(g_Alfabet, "letters.txt")
    End Sub

    ''' <summary>
    ''' Clears the list and then appends every line, blank ones included, so each list index equals
    ''' the file's zero-based line number. The file is read with the system default ANSI code page,
    ''' unlike paths.txt. Exceptions from opening the file reach the caller; CheckDataPath catches
    ''' them for its two files.
    ''' </summary>
    Public Sub LoadLangList(ByRef aList As List(Of String), ByVal aFile As String)
        Dim aReader As System.IO.StreamReader
        Dim aLine As String
        aReader = New System.IO.StreamReader(AppPath() & "lang\" & g_Lang & "\" & aFile, System.Text.Encoding.Default)
        aList.Clear()
        While Not aReader.EndOfStream
            aLine = aReader.ReadLine()
            aList.Add(aLine)
        End While
        aReader.Close()
        aReader.Dispose()
        aReader = Nothing
    End Sub

    Public Function GetLangString(ByVal aStringId As Integer) As String
        ' An empty list or any id outside the range returns a placeholder instead of throwing.
        If m_Strings.Count = 0 Or aStringId < 0 Or aStringId >= m_Strings.Count Then
            Return "STRING MISSING"
        End If
        Return m_Strings(aStringId)
    End Function

    ''' <summary>
    ''' The values are zero-based line indexes into strings.txt and run consecutively from 0 to 46.
    ''' </summary>
    Public Enum CrossEditorStrings As Integer
        CE_STR_TITLE = 0
        CE_STR_EXIT = 1
        CE_STR_NEW = 2
        CE_STR_SAVE = 3
        CE_STR_PREVIEW = 4
        CE_STR_DELETE = 5
        CE_STR_WORDDIR = 6
        CE_STR_TURNWORD = 7
        CE_STR_MARKBOTTOM = 8
        CE_STR_MARKRIGHT = 9
        CE_STR_RANDOMWORD = 10
        CE_STR_RANDOMTOOL = 11
        CE_STR_INFO = 12
        CE_STR_0 = 13
        CE_STR_CROSSLABEL = 14
        CE_STR_LISTLABEL = 15
        CE_STR_WORDLABEL = 16
        CE_STR_POSLABEL = 17
        CE_STR_1 = 18
        CE_STR_SELECTCROSS = 19
        CE_STR_SELECTWORDLIST = 20
        CE_STR_SELECTWORD = 21
        CE_STR_FILTER = 22
        CE_STR_UNUSEDWORDS = 23
        CE_STR_2 = 24
        CE_STR_DELQ = 25
        CE_STR_OVERWRITEQ = 26
        CE_STR_3 = 27
        CE_STR_SMALLCROSS = 28
        CE_STR_MEDIUMCROSS = 29
        CE_STR_LARGECROSS = 30
        CE_STR_ABORTNEW = 31
        CE_STR_4 = 32
        CE_STR_MAXRNDLEN = 33
        CE_STR_CLOSE = 34
        CE_STR_5 = 35
        CE_STR_TOOLTITLE = 36
        CE_STR_WORDUSAGE = 37
        CE_STR_NONUSED = 38
        CE_STR_6 = 39
        CE_STR_RANDOMTITLE = 40
        CE_STR_CHAOSRND = 41
        CE_STR_STAIRSRND = 42
        CE_STR_LISTRND = 43
        CE_STR_MAXTIME = 44
        CE_STR_MAXFILL = 45
        CE_STR_DUPLICATES = 46
    End Enum

    ''' <summary>
    ''' Zero-based line indexes into strings.txt, as for CrossEditorStrings.
    ''' </summary>
    Public Enum MainStrings As Integer
        _MAIN = 0
        _PROFILES = 1
        SELECTPROFILE = 2
        NEWPROFILE = 3
        INCORRECTPROFILE = 4
        PROFILENOTNEW = 5
        DELPROFILE = 6
        PROFILECANCEL = 7
        PROFILEOK = 8
        _SETTINGS = 9
        INFOTEXT = 10
        LEVEL = 11
        UPPERCASE = 12
        MUSICONOFF = 13
        ENDMUSICONOFF = 14
        HELPSPEECHONOFF = 15
        MENUSTOPONOFF = 16
        GAMESTOPONOFF = 17
        NEXTBTNONOFF = 18
        STARONOFF = 19
        MASCOTONOFF = 20
        SAVEANDEXIT = 21
        LOCKBUTTONS = 22
        MANUAL = 23
        GUIDE = 24
        ABOUT = 25
        EASY = 26
        MEDIUM = 27
        HARD = 28
        _ERRORS = 29
        LICENCE = 30
        DATAERROR = 31
        CDMISSING = 32
        WRONGLICENCE = 33
        EXPIRED = 34
        INSTALLERROR = 35
        CREATEDATAFOLDER = 36
        _ABOUT = 37
        PEDAGOGY = 38
        GRAPHICS = 39
        DEVELOPMENT = 40
        VOICE = 41
        MUSIC = 42
    End Enum
End Module
