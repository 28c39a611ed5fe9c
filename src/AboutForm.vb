''' <summary>
''' Shows a full-screen credits page whose font, stop button and spacing scale with the global
''' factors g_HPerc and g_WPerc. The Load handler sets the form bounds, then fonts, then texts, then
''' positions, because each placement reads a label's current size. Five header and text pairs sit
''' in two columns centred at 33% and 60% of the width, with a last pair centred at 45%. Escape or
''' the stop button closes the form, and the button swaps its picture on hover.
''' </summary>
Public Class AboutForm

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Done first because every size and position below is read from ClientRectangle, so on a
        ' 900-pixel-high client the button becomes 63 by 63.
        Me.Bounds = Screen.PrimaryScreen.Bounds

        '
        'Scale graphics
        '
        Dim ButtonSz As New Size(Me.ClientRectangle.Height * 0.07, Me.ClientRectangle.Height * 0.07) 'Button at 7% of hight
        ' Size is in pixels, so at g_HPerc 0.5 the headers drop from 28 to 14 pixels.
        Dim HeaderFont As New Font("Comic Sans MS", 28 * g_HPerc, FontStyle.Bold, GraphicsUnit.Pixel)

        With Me
            StopBtn.Size = ButtonSz
            StopBtn.Location = New Point(10 * g_WPerc, 10 * g_HPerc)

            PedagogyHeader.Font = HeaderFont
            Pedagogy.Font = HeaderFont
            GraphicsHeader.Font = HeaderFont
            Graphics.Font = HeaderFont
            Program.Font = HeaderFont
            ProgramHeader.Font = HeaderFont
            VoiceHeader.Font = HeaderFont
            Voice.Font = HeaderFont
            MusicHeader.Font = HeaderFont
            Music.Font = HeaderFont

            '
            'Texts and locations
            '
            PedagogyHeader.Text = GetLangString(MainStrings.PEDAGOGY)
            Pedagogy.Text = "Maria Lindqvist" & vbCrLf & "Sunfield Learning Co" & vbCrLf & "www.sunfield.example"
            ProgramHeader.Text = GetLangString(MainStrings.DEVELOPMENT)
            Program.Text = "Peter Holm" & vbCrLf & "Oakridge Software Co" & vbCrLf & "www.oakridge.example"
            GraphicsHeader.Text = GetLangString(MainStrings.GRAPHICS)
            Graphics.Text = "Sara Berg"
            VoiceHeader.Text = GetLangString(MainStrings.VOICE)
            Voice.Text = "Lena Ek"
            MusicHeader.Text = GetLangString(MainStrings.MUSIC)
            Music.Text = "Jonas Lindqvist" & vbCrLf & "Olof Strand"

            ' Subtracting half the label height centres it on the line: at 900 high with a 40-high
            ' label, Top = 162 - 20 = 142.
            PedagogyHeader.Top = (Me.ClientRectangle.Height * 0.18 - PedagogyHeader.Height * 0.5)
            PedagogyHeader.Left = (Me.ClientRectangle.Width * 0.33 - PedagogyHeader.Width * 0.5)
            Pedagogy.Top = PedagogyHeader.Bottom
            Pedagogy.Left = (Me.ClientRectangle.Width * 0.33 - Pedagogy.Width * 0.5)

            ' Shares the left header's top so both columns start on one row.
            ProgramHeader.Top = PedagogyHeader.Top
            ProgramHeader.Left = (Me.ClientRectangle.Width * 0.6 - ProgramHeader.Width * 0.5)
            Program.Top = ProgramHeader.Bottom
            Program.Left = (Me.ClientRectangle.Width * 0.6 - Program.Width * 0.5)

            ' The second row starts 50 scaled pixels below the left column's text.
            VoiceHeader.Top = Pedagogy.Bottom + 50 * g_HPerc
            VoiceHeader.Left = (Me.ClientRectangle.Width * 0.33 - VoiceHeader.Width * 0.5)
            Voice.Top = VoiceHeader.Bottom
            Voice.Left = (Me.ClientRectangle.Width * 0.33 - Voice.Width * 0.5)

            MusicHeader.Top = VoiceHeader.Top
            MusicHeader.Left = (Me.ClientRectangle.Width * 0.6 - MusicHeader.Width * 0.5)
            Music.Top = MusicHeader.Bottom
            Music.Left = (Me.ClientRectangle.Width * 0.6 - Music.Width * 0.5)

            ' Placed under the music text and centred at 45%, between the two columns.
            GraphicsHeader.Top = Music.Bottom + 50 * g_HPerc
            GraphicsHeader.Left = (Me.ClientRectangle.Width * 0.45 - GraphicsHeader.Width * 0.5)
            Graphics.Top = GraphicsHeader.Bottom
            Graphics.Left = (Me.ClientRectangle.Width * 0.45 - Graphics.Width * 0.5)

            ' HeaderFont stays undisposed: the labels above draw with it for as long as they live.
        End With

    End Sub

    Private Sub AboutForm_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub StopBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopBtn.Click
        Me.Close()
    End Sub
    Private Sub StopBtn_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopBtn.MouseEnter
        ' The old image is disposed before it is replaced, so this assumes the button already has
        ' a background image.
        StopBtn.BackgroundImage.Dispose()
        ' FilePath turns the backslashes into this system's folder separator before the file is
        ' opened.
        StopBtn.BackgroundImage = Image.FromFile(FilePath(AppPath() & "gfx\buttons\stop1.png"))
    End Sub

    Private Sub StopBtn_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles StopBtn.MouseLeave
        StopBtn.BackgroundImage.Dispose()
        StopBtn.BackgroundImage = Image.FromFile(FilePath(AppPath() & "gfx\buttons\stop0.png"))
    End Sub
End Class
