''' <summary>
''' Shows and edits a licence made of a name, an extra field and five codes. On load, g_Licence
''' reads the key file and fills the text boxes, and then each code gets a lamp. A lamp is on when
''' its code matches what g_Licence.GetLicenceFromName computes from the current name, extra field
''' and that code's index. Every edit rechecks all lamps. On close, with name and extra both filled
''' in, the seven fields are written to the key file and then stored in g_Licence.
''' </summary>
Public Class LicenceForm

    ''' <summary>
    ''' Blocks CheckCodes while Load fills the boxes, since each assignment raises TextChanged; the
    ''' lamps are drawn once at the end instead.
    ''' </summary>
    Private m_InLoad As Boolean = True
    ''' <summary>
    ''' Entry n pairs with entry n of m_CodeLampList and with licence code index n; the add order in
    ''' Load keeps them aligned.
    ''' </summary>
    Private m_CodeTextList As New List( _
    Of Windows.Forms.TextBox)
    Private m_CodeLampList As New List( _
      Of Windows.Forms.PictureBox)

    Private Sub LicenceForm_Load( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles MyBase.Load

        m_InLoad = True

        Me.Text = Language.GetLangString(30) 'Licens

        m_CodeTextList.Add(Code1Text)
        m_CodeTextList.Add(Code2Text)
        m_CodeTextList.Add(Code3Text)
        m_CodeTextList.Add(Code4Text)
        m_CodeTextList.Add(Code5Text)

        m_CodeLampList.Add(Code1Pic)
        m_CodeLampList.Add(Code2Pic)
        m_CodeLampList.Add(Code3Pic)
        m_CodeLampList.Add(Code4Pic)
        m_CodeLampList.Add(Code5Pic)

        g_Licence.ReadFromFile(AppPath() & "licence.key")

        NameText.Text = g_Licence.GetName()
        ExtraText.Text = g_Licence.GetExtra()
        Code1Text.Text = g_Licence.GetCode(0)
        Code2Text.Text = g_Licence.GetCode(1)
        Code3Text.Text = g_Licence.GetCode(2)
        Code4Text.Text = g_Licence.GetCode(3)
        Code5Text.Text = g_Licence.GetCode(4)

        ' Must be cleared before the final CheckCodes, which would otherwise exit without drawing
        ' any lamp.
        m_InLoad = False

        CheckCodes()
    End Sub

    Private Sub LicenceForm_FormClosed( _
      ByVal sender As Object, _
      ByVal e As System.Windows.Forms.FormClosedEventArgs) _
      Handles Me.FormClosed
        ' An empty name or extra field leaves both the file and g_Licence unchanged.
        If NameText.Text.Length = 0 Then
            Exit Sub
        End If
        If ExtraText.Text.Length = 0 Then
            Exit Sub
        End If
        Try
            ' False overwrites the file, which gets one field per line: name, extra, then codes 0
            ' to 4.
            Dim OutFile As New System.IO.StreamWriter("" & _
              AppPath() & "licence.key", _
            False, System.Text.Encoding.UTF8)
            OutFile.WriteLine(NameText.Text)
            OutFile.WriteLine(ExtraText.Text)
            OutFile.WriteLine(Code1Text.Text)
            OutFile.WriteLine(Code2Text.Text)
            OutFile.WriteLine(Code3Text.Text)
            OutFile.WriteLine(Code4Text.Text)
            OutFile.WriteLine(Code5Text.Text)
            OutFile.Close()
            OutFile.Dispose()
        Catch x As Exception
            MsgBox("Licence write failed: " & x.ToString, _
              MsgBoxStyle.Critical, _
                   "Licence")
            ' Leaving here also skips updating g_Licence, so it keeps its loaded values.
            Exit Sub
        End Try
        'save license data in object
        g_Licence.SetName(NameText.Text)
        g_Licence.SetExtra(ExtraText.Text)
        g_Licence.SetCode(0, Code1Text.Text)
        g_Licence.SetCode(1, Code2Text.Text)
        g_Licence.SetCode(2, Code3Text.Text)
        g_Licence.SetCode(3, Code4Text.Text)
        g_Licence.SetCode(4, Code5Text.Text)
    End Sub
    Private Sub CheckCodes()
        If m_InLoad Then Exit Sub
        Dim UserName, Extra As String
        UserName = NameText.Text
        Extra = ExtraText.Text

        For Index As Integer = 0 To m_CodeTextList.Count - 1
            ' For index 2, the third lamp lights only if Code3Text is non-empty and equals
            ' GetLicenceFromName(name, extra, 2). An empty box stays off.
            If g_Licence.GetLicenceFromName( _
              UserName, _
             Extra, Index) = m_CodeTextList(Index).Text _
             And Not m_CodeTextList(Index).Text.Length = 0 _
            Then
                m_CodeLampList(Index).BackgroundImage = _
                  CodeOnPic.BackgroundImage
            Else
                m_CodeLampList(Index).BackgroundImage = _
                 CodeOffPic.BackgroundImage
            End If
            m_CodeLampList(Index).Refresh()
        Next
        Me.Refresh()
    End Sub
    Private Sub CodeTextChanged( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles NameText.TextChanged, _
      ExtraText.TextChanged, _
      Code1Text.TextChanged, _
      Code2Text.TextChanged, _
      Code3Text.TextChanged, _
      Code4Text.TextChanged, _
      Code5Text.TextChanged
        ' Name and extra feed every code's check, so any of the seven boxes can change all five
        ' lamps.
        CheckCodes()
    End Sub

    Private Sub LinkToBuy_LinkClicked( _
      ByVal sender As System.Object, _
      ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) _
      Handles LinkToBuy.LinkClicked
        Try
            ' Any failure to open the page is ignored.
            System.Diagnostics.Process.Start("http://www.brisalia.se")
        Catch x As Exception

        End Try

    End Sub
End Class
