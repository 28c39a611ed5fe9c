''' <summary>
''' Lists the saved .pam files in the data folder for the current language and lets the user pick
''' one or delete one. The list shows names without their extension. Selecting a row rebuilds the
''' full path into m_PaintFile, which the caller reads after the dialog returns OK. Deleting removes
''' the .pam file and its numbered PNG images, then reloads the list.
''' </summary>
Public Class PaintAndMoreLoad
    ''' <summary>
    ''' Stays empty until a row is selected, so the caller should only read it after an OK result.
    ''' </summary>
    Public m_PaintFile As String = ""


    Private Sub PaintAndMoreLoad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadPaintFiles()
    End Sub

    Private Sub LoadPaintFiles()
        Dim lDir As New IO.DirectoryInfo(g_DataPath & "paintandmore" & "\" & g_Lang & "\")
        Dim lFileVec() As IO.FileInfo = lDir.GetFiles("*.pam")
        FileList.ClearSelected()
        FileList.Items.Clear()

        For Each lFileIO As IO.FileInfo In lFileVec
            ' Cuts the last four characters, ".pam", so "house.pam" shows as "house". The
            ' selection handler adds ".pam" back to rebuild the path.
            FileList.Items.Add(lFileIO.Name.Substring(0, lFileIO.Name.Length - 4))
        Next

    End Sub

    Private Sub OKPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKPic.Click
        ' Requiring a selection means OK is only returned after a row has set m_PaintFile.
        If FileList.SelectedIndex < 0 Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub StopPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopPic.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub FileList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileList.SelectedIndexChanged
        m_PaintFile = g_DataPath & "paintandmore" & "\" & g_Lang & "\" & FileList.SelectedItem & ".pam"
    End Sub

    Private Sub DelPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelPic.Click
        m_PaintFile = g_DataPath & "paintandmore" & "\" & g_Lang & "\" & FileList.SelectedItem & ".pam"
        If MsgBox("Vill du verkligen ta bort " & FileList.SelectedItem & "?", MsgBoxStyle.YesNo, g_Title) = MsgBoxResult.Yes Then

            Try
                IO.File.Delete(m_PaintFile)

                'Delete all images (if there), should be 5 at most
                DeleteImages(m_PaintFile)
                ' If deleting the .pam throws, its images are kept, the list is not refreshed and
                ' the user is told why.
                LoadPaintFiles()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, g_Title)
            End Try
        End If

    End Sub
    Private Sub DeleteImages(ByVal aPAMName As String)
        ' Strips ".pam" from the path, so "...\house.pam" leads to checks for "...\house-1.png"
        ' through "...\house-5.png".
        Dim lName As String = aPAMName.Substring(0, aPAMName.Length - 4)
        Dim lPNGName As String
        For i As Integer = 1 To 5
            lPNGName = lName & "-" & i.ToString & ".png"
            ' Each image has its own Try, so a failed delete is ignored and the remaining numbers
            ' are still tried.
            Try
                If IO.File.Exists(lPNGName) Then
                    IO.File.Delete(lPNGName)
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub
End Class
