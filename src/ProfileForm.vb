' Dialog for choosing, creating and deleting the profiles kept as .pro files in g_ProfilePath. It
' acts directly on the shared g_Profile object. The list is rebuilt from the folder after each
' change and then shows g_Profile's name. OK loads the chosen file and records it as the last
' profile. Adding a profile resets g_Profile to defaults under the new name and saves it at once.
Imports System.IO
Imports System.Drawing

Public Class ProfileForm

    ''' <summary>
    ''' Set while a click handler runs, so a second click is ignored; such a click can arrive while
    ''' a message box or input box is open.
    ''' </summary>
    Dim inEvent As Boolean = False

    Private Sub ProfileForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BackColor = Color.FromArgb(142, 207, 245)

        Me.Text = GetLangString(MainStrings.SELECTPROFILE)
        SetToolTips()
        LoadProfileList()
    End Sub

    Private Sub OKPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKPic.Click
        If (inEvent = True) Then Exit Sub
        inEvent = True

        ' If the named file is missing, Load changes nothing and SaveLast records the name
        ' g_Profile already had. The form closes in every case.
        If (Len(ProfileList.Text) <> 0) Then
            g_Profile.Load(g_ProfilePath + ProfileList.Text + ".pro")
            g_Profile.SaveLast()
        Else
            If (ProfileList.Items.Count > 0) Then ProfileList.SelectedIndex = 0
        End If
        Me.Close()
        inEvent = False
    End Sub

    Private Sub AddPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddPic.Click
        If (inEvent = True) Then Exit Sub
        inEvent = True

        If (g_Licence.ISDEMO) Then
            MsgBox("DEMO - DEMO - DEMO", MsgBoxStyle.Information, g_Title)
            inEvent = False
            Exit Sub
        End If

        Dim ProfName As String = InputBox(GetLangString(MainStrings.NEWPROFILE), g_Title)
        Dim fi As FileInfo
        Dim EmptyOK As Boolean = False

        If (CheckCharacterInput(ProfName, EmptyOK) = False) Then
            MsgBox(GetLangString(MainStrings.INCORRECTPROFILE), MsgBoxStyle.Exclamation, g_Title)
            inEvent = False
            Exit Sub
        End If

        ' InputBox returns an empty string on Cancel, so this leaves without creating a profile.
        If (ProfName.Length = 0) Then
            inEvent = False
            Exit Sub
        End If

        fi = New FileInfo(g_ProfilePath + ProfName + ".pro")

        If (fi.Exists = True) Then
            MsgBox(GetLangString(MainStrings.PROFILENOTNEW), MsgBoxStyle.Exclamation, g_Title)
        Else
            ' SetDefault overwrites the in-memory g_Profile, so the new profile is current even
            ' before OK is pressed. Save then writes its default file.
            g_Profile.SetDefault(ProfName)
            g_Profile.Save(fi.FullName)
            LoadProfileList()
            ProfileList.Text = ProfName
        End If
        inEvent = False
    End Sub

    Private Sub DelPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelPic.Click
        Dim fi As FileInfo

        If (inEvent = True) Then Exit Sub
        If (Len(ProfileList.Text) = 0) Then Exit Sub

        ' do not delete profile
        If (ProfileList.Text = g_Title) Then Exit Sub
        If (ProfileList.Text = GetLangString(MainStrings.EASY)) Then Exit Sub
        If (ProfileList.Text = GetLangString(MainStrings.MEDIUM)) Then Exit Sub
        If (ProfileList.Text = GetLangString(MainStrings.HARD)) Then Exit Sub

        ' The guard is set only after the checks above, so their early exits need no reset.
        inEvent = True
        fi = New FileInfo(g_ProfilePath + ProfileList.Text + ".pro")
        If (fi.Exists) Then
            fi.Delete()
        End If
        LoadProfileList()
        inEvent = False
    End Sub

    Private Sub StopPic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopPic.Click
        Me.Close()
    End Sub

    Private Sub ProfileForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then Me.Close()
    End Sub

    Private Sub LoadProfileList()
        Dim di As DirectoryInfo
        Dim ProfileArray() As FileInfo
        Dim i As Long
        Dim Name As String

        di = New DirectoryInfo(g_ProfilePath)
        ProfileList.Items.Clear()
        ' Only names ending in ".pro" are listed, with the four-character extension cut off. For
        ' example, "Test.pro" becomes "Test". The match is case-sensitive.
        ProfileArray = di.GetFiles()
        For i = 0 To ProfileArray.Length - 1
            Name = ProfileArray(i).Name
            If (Name.EndsWith(".pro") = True) Then
                Name = Name.Substring(0, Name.Length - 4)
                ProfileList.Items.Add(Name)
            End If
        Next
        ' Any error while showing the current name is ignored, so the filled list still appears.
        Try
            ProfileList.Text = g_Profile.m_Name
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SetToolTips()
        ToolTip1.SetToolTip(AddPic, GetLangString(MainStrings.NEWPROFILE))
        ToolTip1.SetToolTip(DelPic, GetLangString(MainStrings.DELPROFILE))
        ToolTip1.SetToolTip(StopPic, GetLangString(MainStrings.PROFILECANCEL))
        ToolTip1.SetToolTip(OKPic, GetLangString(MainStrings.PROFILEOK))
    End Sub

End Class
