''' <summary>
''' Shows a full-screen splash that displays licence details and closes itself after one timer tick.
''' Load sizes the form, calls SetupForm to scale and place the labels and pictures, then runs the
''' licence checks and rewrites the name label with the final licence name. A time-limited copy
''' outside its allowed window gets a warning and a Cancel result, and returns before the timer
''' starts. Otherwise the timer's first tick sets the result to OK.
''' </summary>
Public Class SplashForm

    Private Sub SplashForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.Resources.icon
        Me.WindowState = FormWindowState.Maximized
        Me.CenterToScreen()
        ' Bounds is set after maximizing and centring, so the form ends up covering the whole
        ' primary screen.
        Me.Bounds = Screen.PrimaryScreen.Bounds

        ' Cleared first so the label stays blank when no licence name is set.
        LicenceNameLabel.Text = ""

        'Form Help Setup
        Call SetupForm()

        If g_Licence.ISTIMELIMITED Then
            g_Licence.SetName("Beta copy" + vbCrLf + "Time limited")
            Dim d As Date
            d = Now()
            ' The copy only runs up to a fixed month of a fixed year; any later or other year
            ' cancels.
            If d.Year <> 2012 Or d.Month > 10 Then
                MsgBox(GetLangString(34), MsgBoxStyle.Exclamation, g_Title)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If
        End If

        If g_Licence.ISDEMO Then
            g_Licence.SetName("TIME LIMITED DEMO")
        End If

        If g_Licence.ISLICENCE = True Then
            ' If the key file can't be read, LicenceForm is shown modally and then disposed before
            ' the name is read again.
            If g_Licence.ReadFromFile(AppPath() + "licence.key") = False Then
                LicenceForm.ShowDialog((Me))
                LicenceForm.Dispose()
            End If
        End If

        ' This replaces the title-based text that SetupForm wrote.
        If (g_Licence.GetName().Length > 0) Then
            If g_Lang = "swedish" Then
                LicenceNameLabel.Text = "Licensansvarig:" + vbCrLf + g_Licence.GetName() + vbCrLf + g_Licence.GetExtra()
            Else
                LicenceNameLabel.Text = "Licenced to:" + vbCrLf + g_Licence.GetName() + vbCrLf + g_Licence.GetExtra()
            End If
        Else
            LicenceNameLabel.Text = ""
        End If

        ' The text has changed, so the label is centred again using its current width.
        LicenceNameLabel.Left = (Me.ClientRectangle.Width * 0.5) - (LicenceNameLabel.Width * 0.5)

        SplashTimer.Start()
    End Sub

    Private Sub SetupForm()
        'Init Fonts used
        LicenceNameLabel.Font = New Font(g_DefFont, 40.0! * g_HPerc, FontStyle.Bold, GraphicsUnit.Pixel)
        LicenceNameLabel.ForeColor = Color.White
        If (g_Licence.GetName().Length > 0) Then
            LicenceNameLabel.Text = g_Title + vbCrLf + g_Licence.GetName() + vbCrLf + g_Licence.GetExtra()
        End If

        LicenceNameLabel.Left = (Me.ClientRectangle.Width * 0.5) - (LicenceNameLabel.Width * 0.5)
        ' Puts the label's centre at 40 percent of the client height.
        LicenceNameLabel.Top = (Me.ClientRectangle.Height * 0.4) - (LicenceNameLabel.Height * 0.5)

        VersionLabel.Font = New Font(g_DefFont, 20.0! * g_HPerc, FontStyle.Bold, GraphicsUnit.Pixel)
        VersionLabel.ForeColor = Color.White
        VersionLabel.Text = VERSION
        VersionLabel.Left = Me.ClientRectangle.Right - VersionLabel.Width - (5.0! * g_WPerc)
        VersionLabel.Top = Me.ClientRectangle.Height - VersionLabel.Height - (5.0! * g_HPerc)

        CopyLabel.Font = New Font(g_DefFont, 24.0! * g_HPerc, FontStyle.Bold, GraphicsUnit.Pixel)
        CopyLabel.ForeColor = Color.White
        CopyLabel.Width = Me.ClientRectangle.Width
        CopyLabel.Top = Me.ClientRectangle.Height - (CopyLabel.Height * 1.15)
        CopyLabel.Left = (Me.ClientRectangle.Width * 0.5) - (CopyLabel.Width * 0.5)

        ' Only the height is scaled; the width keeps its designed value.
        LeftTeddy.Height = LeftTeddy.Height * g_HPerc
        LeftTeddy.Left = 5
        LeftTeddy.Top = (Me.ClientRectangle.Height * 0.5) - (LeftTeddy.Height * 0.5)

        RightTeddy.Height = RightTeddy.Height * g_HPerc
        RightTeddy.Left = Me.ClientRectangle.Width - RightTeddy.Width - 5
        RightTeddy.Top = LeftTeddy.Top


    End Sub


    Private Sub SplashTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplashTimer.Tick
        ' The timer is stopped first so that the tick runs only once.
        SplashTimer.Stop()
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
