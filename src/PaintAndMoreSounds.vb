''' <summary>
''' Manages the .wav sounds in the language's audio folder. It lists them, plays one when it is
''' selected or Play is clicked, imports a file by copying it into the folder, and deletes one after
''' a Yes/No prompt. m_FileIOList and SoundList are filled in the same order, so a list index also
''' indexes the matching FileInfo. Each change reloads both lists together. m_WavFile keeps the path
''' of the last sound picked for playing, and the caller reads it after OK.
''' </summary>
Public Class PaintAndMoreSounds
    Public m_WavFile As String = ""
    ''' <summary>
    ''' Holds the same order as SoundList.Items, so the selected index maps straight to a file.
    ''' </summary>
    Private m_FileIOList As New List(Of System.IO.FileInfo)

    Private Sub PaintAndMoreSounds_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = g_Title
        LoadSoundFiles()
    End Sub

    Private Sub LoadSoundFiles()

        m_FileIOList.Clear()
        SoundList.Items.Clear()
        ' Both lists are cleared before this point. If the folder is missing or cannot be read,
        ' the exception is swallowed and the dialog shows no sounds.
        Try
            Dim lDir As New IO.DirectoryInfo(g_DataPath & "paintandmore\" & g_Lang & "\audio\")
            Dim lFileVec() As IO.FileInfo = lDir.GetFiles("*.wav")

            For Each lFileIO As IO.FileInfo In lFileVec
                m_FileIOList.Add(lFileIO)
            Next
            For Each lFileIO As IO.FileInfo In m_FileIOList
                SoundList.Items.Add(lFileIO.Name.Substring(0, lFileIO.Name.Length - 4))
            Next

        Catch ex As Exception
        End Try

    End Sub
    Private Sub PlaySelected()
        If SoundList.SelectedIndex < 0 Then Exit Sub
        Try
            ' m_WavFile is assigned before playback, so it keeps the chosen path even if playing
            ' throws.
            m_WavFile = m_FileIOList(SoundList.SelectedIndex).FullName
            My.Computer.Audio.Play(m_WavFile)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub StopPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopPic.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub OKPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKPic.Click
        ' OK does not require a selection. The caller receives whatever m_WavFile last held, which
        ' is "" if nothing was played.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub SoundList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoundList.SelectedIndexChanged
        PlaySelected()
    End Sub

    Private Sub PlayBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayBtn.Click
        PlaySelected()
    End Sub

    Private Sub AddSound_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddSound.Click
        Dim lBrowseWavFileDialog As New OpenFileDialog()
        lBrowseWavFileDialog.Title = g_Title
        lBrowseWavFileDialog.InitialDirectory = "c:\"
        lBrowseWavFileDialog.RestoreDirectory = True
        lBrowseWavFileDialog.FileName = ""
        lBrowseWavFileDialog.Filter = "Wav Files(*.wav)|*.wav"
        If lBrowseWavFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Try
                Dim lSelectedSound As New IO.FileInfo(lBrowseWavFileDialog.FileName)
                ' Passing True to CopyTo overwrites a sound of the same name already in the
                ' folder.
                lSelectedSound.CopyTo(g_DataPath & "paintandmore\" & g_Lang & "\audio\" & lSelectedSound.Name, True)
                LoadSoundFiles()
                ' List items have no ".wav", so the name is cut the same way to select the new sound.
                SoundList.Text = lSelectedSound.Name.Substring(0, lSelectedSound.Name.Length - 4)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Exclamation, g_Title)
            End Try
        End If
    End Sub

    Private Sub DelSound_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelSound.Click
        If SoundList.SelectedIndex < 0 Then Exit Sub
        ' The file is taken through the parallel list, so the deleted file matches the highlighted
        ' row.
        Dim lSoundIO As System.IO.FileInfo = m_FileIOList(SoundList.SelectedIndex)
        Dim lText As String = SoundList.Text
        If MsgBox("Vill du verkligen ta bort " & lText & "?", MsgBoxStyle.YesNo, g_Title) = MsgBoxResult.Yes Then

            Try
                IO.File.Delete(lSoundIO.FullName)
                ' The list reloads only after a successful delete. A failed delete is silent and
                ' leaves the list unchanged.
                LoadSoundFiles()
            Catch ex As Exception

            End Try
        End If

    End Sub
End Class
