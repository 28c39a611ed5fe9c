''' <summary>
''' A selection dialog that highlights the control matching the current choice, then records a
''' clicked picture box's name as the new choice and closes with OK.
''' </summary>
Public Class MemorySelectList

    Public m_SelList As String = "animals.dat"

    Private Sub MemorySelectList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each ctrl As Control In Me.Controls
            ' Only the control whose Name equals m_SelList is highlighted; every other control is
            ' reset to white.
            If ctrl.Name = m_SelList Then
                ctrl.BackColor = Color.LightSkyBlue
            Else
                ctrl.BackColor = Color.White
            End If
        Next ctrl
    End Sub

    Private Sub SelectList(ByVal aList As String)
        m_SelList = aList

        ' DialogResult is set before Close so a ShowDialog caller sees OK and can then read
        ' m_SelList.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Category_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles memanimals.Click, membirds.Click, memclothes.Click, memflowers.Click, _
    memhousehold.Click, memfurniture.Click, memphotos.Click, memfood.Click, allwords.Click, memvehicles.Click, memvegetables.Click, memmushrooms.Click
        Dim aPB As PictureBox
        ' DirectCast throws if the sender is not a PictureBox.
        aPB = DirectCast(sender, PictureBox)
        Call SelectList(aPB.Name)
    End Sub

End Class
