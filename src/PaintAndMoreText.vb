''' <summary>
''' Closes with an OK result on the button click, hiding the window instead of disposing it.
''' </summary>
Public Class PaintAndMoreText

    Private Sub OKBtn_Click(sender As Object, e As EventArgs) Handles OKBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

End Class
