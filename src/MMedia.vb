' Wraps the Windows MCI command-string interface to open, play, loop, pause, seek, query and close
' one media file at a time. OpenMedia registers the file under an alias equal to its quoted path,
' and every later command is built from that alias, so OpenMedia must run first. Repeats come from
' either the MCI repeat flag in LoopMedia or a WinForms timer that PlayMedia creates to replay the
' clip each clip length.
Imports System.Runtime.InteropServices
Imports System.Math

Public Class MMedia
    ''' <summary>
    ''' When True, unsupported types and non-zero MCI return codes are shown in message boxes;
    ''' otherwise they are silent.
    ''' </summary>
    Public m_bUseErrorMessages As Boolean = False
    ''' <summary>
    ''' Clip length in milliseconds from OpenMedia; a reported length of 0 is stored as 1.
    ''' </summary>
    Public m_Length As Single = 1.0F
    Public m_Path As String = ""
    ''' <summary>
    ''' Alias of the open file, which is its path with quotes added when it contains a space; empty
    ''' means nothing is open.
    ''' </summary>
    Private m_Alias As String = ""
    Private m_bWait As Boolean = False
    Private m_bHasLoopTimer As Boolean = False
    Private m_LoopTimer As Windows.Forms.Timer = Nothing

    Private Declare Auto Function mciSendString Lib "winmm.dll" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As UInteger, ByVal hwndCallback As IntPtr) As Integer
    Private Declare Auto Function mciGetErrorString Lib "winmm.dll" (ByVal dwError As Integer, ByVal lpstrBuffer As String, ByVal uLength As UInteger) As Integer

    ''' <summary>
    ''' Closes any open file first. Returns 1 for a missing file, 0 (the Integer default from Exit
    ''' Function) for an unsupported extension, and otherwise the length in milliseconds, at least
    ''' 1.
    ''' </summary>
    Public Function OpenMedia(ByVal sTheFile As String) As Integer
        Dim sSoundType As String

        If m_Alias.Length > 0 Then
            CloseMedia()
        End If

        If Not System.IO.File.Exists(sTheFile) Then Return 1

        ' The device type comes from the last three characters only, ignoring case, so "song.wav"
        ' maps to Waveaudio and "x.mp3" to mpegvideo.
        Select Case UCase(Microsoft.VisualBasic.Right(sTheFile, 3))

            Case "WAV"
                sSoundType = "Waveaudio"
            Case "AVI"
                sSoundType = "AviVideo"
            Case "MID"
                sSoundType = "Sequencer"
            Case "MP3"
                sSoundType = "mpegvideo"
            Case Else
                If m_bUseErrorMessages Then
                    MsgBox("OpenMedia: Media type not supported.", MsgBoxStyle.Critical, g_Title)
                End If
                Exit Function
        End Select

        m_Path = sTheFile
        ' Quoting keeps a spaced path as one MCI token, and the quoted form is also the alias used
        ' by all later commands.
        If InStr(sTheFile, " ") <> 0 Then
            sTheFile = Chr(34) & sTheFile & Chr(34)
        End If
        m_Alias = sTheFile
        Dim s As String = "Open " & sTheFile & " ALIAS " & sTheFile & " TYPE " & sSoundType & " wait"
        mciSendString(s, "", 0, 0)

        m_Length = Length()
        If 0.0F = m_Length Then
            m_Length = 1.0F
        End If

        Return CInt(m_Length)

    End Function

    Public Sub CloseMedia()
        If m_bHasLoopTimer Then
            RemoveHandler m_LoopTimer.Tick, AddressOf OnLoopTimerEvent
            m_LoopTimer.Dispose()
            m_LoopTimer = Nothing
            m_bHasLoopTimer = False
        End If

        StopMedia()

        If m_Alias.Length <> 0 Then
            Dim s As String = "Close " & m_Alias
            mciSendString(s, "", 0, IntPtr.Zero)
            m_Alias = ""
        End If
        m_Path = ""

    End Sub

    ''' <summary>
    ''' Always restarts from position 0. aPlayPaused blocks the calling thread for the clip length
    ''' after starting.
    ''' </summary>
    Public Sub PlayMedia(Optional ByVal aPlayPaused As Boolean = False, Optional ByVal aLoopFlag As Boolean = False)

        SeekMedia(0.0F)
        Dim sCom As String = "Play " & m_Alias
        If m_bWait Then sCom = sCom & " wait"

        ' Timer looping replays the clip every clip length. Each tick calls PlayMedia again, which
        ' restarts the clip and the timer.
        If aLoopFlag AndAlso Not m_bHasLoopTimer Then
            m_LoopTimer = New Windows.Forms.Timer()
            AddHandler m_LoopTimer.Tick, AddressOf OnLoopTimerEvent
            m_bHasLoopTimer = True
        End If

        ErrMsg(mciSendString(sCom, "", 0, IntPtr.Zero))
        If m_bHasLoopTimer Then
            ' The interval is the clip length, so a 3500 ms clip ticks every 3.5 s; a length of 0
            ' leaves the timer stopped.
            Dim iLength As Long = Length()
            If iLength > 0 Then
                m_LoopTimer.Interval = iLength
                m_LoopTimer.Start()
            End If

        End If

        If aPlayPaused Then
            Dim iLength As Integer = Length()
            System.Threading.Thread.Sleep(iLength)
        End If

    End Sub

    Public Sub LoopMedia()
        SeekMedia(0.0F)
        Dim sCom As String = "Play " & m_Alias & " repeat"
        If m_bWait Then sCom = sCom & " wait"
        ErrMsg(mciSendString(sCom, "", 0, IntPtr.Zero))
    End Sub

    Public Sub StopMedia()
        ErrMsg(mciSendString("Stop " & m_Alias, "", 0, IntPtr.Zero))
        If m_bHasLoopTimer Then m_LoopTimer.Stop()
    End Sub

    Public Sub PauseMedia()
        ErrMsg(mciSendString("Pause " & m_Alias, "", 0, IntPtr.Zero))
        If m_bHasLoopTimer Then m_LoopTimer.Stop()
    End Sub

    Public Sub OpenAndPlay(ByVal aPath As String, Optional ByVal aLoopFlag As Boolean = False)

        If aPath.Length = 0 Then Exit Sub
        OpenMedia(aPath)
        PlayMedia(False, aLoopFlag)

    End Sub

    ''' <summary>
    ''' Passes False because the timer already exists; PlayMedia then restarts both the clip and the
    ''' timer.
    ''' </summary>
    Public Sub OnLoopTimerEvent(ByVal sender As Object, ByVal e As System.EventArgs)

        PlayMedia(False, False)
    End Sub

    ''' <summary>
    ''' MCI writes the mode word into the 255-character buffer; any reply containing "playing"
    ''' counts as playing.
    ''' </summary>
    Public Function IsPlaying() As Boolean
        Dim sRet As String = Space(255)
        ErrMsg(mciSendString("Status " & m_Alias & " Mode", sRet, 255, IntPtr.Zero))
        Return sRet.ToLower.Contains("playing")
    End Function

    Public Sub SeekMedia(ByVal nPosition As Single)
        ErrMsg(mciSendString("Seek " & m_Alias & " to " & nPosition, "", 0, IntPtr.Zero))
    End Sub

    ''' <summary>
    ''' Sets millisecond time format before asking for the length; an unparsable reply leaves 0.
    ''' </summary>
    Public Function Length() As Long
        Dim ReturnString As String = Space(255)
        Dim NumericValue As Long = 0

        ErrMsg(mciSendString("Set " & m_Alias & " time format milliseconds", "", 0, IntPtr.Zero))
        ErrMsg(mciSendString("Status " & m_Alias & " length", ReturnString, Len(ReturnString), IntPtr.Zero))
        ReturnString = Trim(ReturnString)

        Long.TryParse(ReturnString, NumericValue)
        Return NumericValue

    End Function

    ''' <summary>
    ''' Acts only when messages are enabled and the code is non-zero, and cuts the MCI error text at
    ''' its first null character.
    ''' </summary>
    Private Sub ErrMsg(ByVal Errorcode As Long)
        Dim retval As Long = 0
        Dim errorstring As String = Space(255)

        If Not m_bUseErrorMessages Then Exit Sub
        If Errorcode = 0 Then Exit Sub

        retval = mciGetErrorString(Errorcode, errorstring, Len(errorstring))

        MsgBox(Left(errorstring, InStr(1, errorstring, Chr(0), 0) - 1), _
        MsgBoxStyle.Information + MsgBoxStyle.Critical, _
        "MciSendStringError: " & Errorcode)

    End Sub

End Class
