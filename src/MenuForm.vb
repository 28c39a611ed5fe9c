' Full-screen menu page that shows a 3x3 grid of game icons for page m_MenuId, with a title
' spelled in letter images and a stop button. Load reads the language title files, loads all
' sprites, then SetupForm lays them out relative to the client area. Mouse handlers highlight
' hovered icons and, on click, apply demo and licence rules before storing the chosen game in
' m_GameId and closing the form. Paint draws the layers and clears m_InLoad, which gates clicks
' until the first paint.
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Runtime.InteropServices

Public Class MenuForm
    ''' <summary>
    ''' Page index; it selects the background image, the title line, the stop-button setting and
    ''' which nine games are shown.
    ''' </summary>
    Public m_MenuId As Integer = 0
    ''' <summary>
    ''' Chosen game index, left at -1 when the form closes through Escape or the stop button.
    ''' </summary>
    Public m_GameId As Integer = -1
    Private m_Background As New SpriteClass
    Private m_StopBtn As New SpriteClass
    Private m_Locked As New SpriteClass

    Private m_GameIconList As New List(Of SpriteClass)
    Private m_TitleLetters As New List(Of SpriteClass)

    Private m_TitleList As New List(Of String)
    Private m_GameNameList As New List(Of String)

    Private m_NumPerPage As Integer = 9 '3x3

    Private m_IsOpen As Boolean = False
    ''' <summary>
    ''' True until the first Paint finishes, so clicks before the form is drawn are ignored.
    ''' </summary>
    Private m_InLoad As Boolean = True
    Private m_MenuMusic As New MMedia

    Private Sub Menu_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Icon = My.Resources.icon
        Me.Bounds = Screen.PrimaryScreen.Bounds

        'Load title
        LoadTitles(AppPath() & "lang\" & g_Lang & "\mixtitles.txt", m_TitleList, 5)
        LoadTitles(AppPath() & "lang\" & g_Lang & "\apptitles.txt", m_GameNameList, 45)

        Try
            'Load Audio
            m_MenuMusic.OpenMedia(AppPath() & "music\menu\teddymix.wav")

            'Load Background
            m_Background.Load(AppPath() & "gfx\menu\bg" & m_MenuId & ".png", g_WPerc, g_HPerc, Me)

            'Load Stop Button
            m_StopBtn.Load(AppPath() & "gfx\buttons\gamestop0.png", g_WPerc, g_HPerc, Me)
            m_StopBtn.Load(AppPath() & "gfx\buttons\gamestop1.png", g_WPerc, g_HPerc, Me)
            ' The profile setting is read at m_MenuId + 1, one above the page index.
            m_StopBtn.m_bVisible = g_Profile.m_MenuStopBtn(m_MenuId + 1)

            'Locked button
            m_Locked.Load(AppPath() & "gfx\buttons\locked.png", g_WPerc, g_HPerc, Me)

            'Load gameicon
            Dim sprite As SpriteClass
            Dim image_path As String
            ' Icon files are numbered from 1 and padded to two digits, so page 0 loads game01 to
            ' game09 and page 1 loads game10 to game18.
            For i = m_MenuId * m_NumPerPage + 1 To m_MenuId * m_NumPerPage + m_NumPerPage
                sprite = New SpriteClass
                image_path = AppPath() & "gfx\menu\game"
                If i < 10 Then image_path &= "0"
                image_path &= i.ToString & ".png"
                sprite.Load(image_path, g_WPerc, g_HPerc, Me)
                m_GameIconList.Add(sprite)
            Next

            'Load Titles
            LoadTitleLetters()

            'Set Location
            SetupForm()

            m_IsOpen = g_Licence.CheckLicence(m_MenuId)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, g_Title)
        End Try
    End Sub

    ''' <summary>
    ''' Appends every UTF-8 line of the file to aList, swallowing read errors, then pads it with
    ''' "MISSINGNAME" up to aNumLines; a 3-line file with aNumLines 5 gets entries 3 and 4 padded.
    ''' Returns False only for a missing file, and then adds no padding.
    ''' </summary>
    Public Function LoadTitles(ByVal aFilePath As String, ByRef aList As List(Of String), ByVal aNumLines As Integer) As Boolean
        Dim fileinfo As New FileInfo(aFilePath)
        If Not fileinfo.Exists Then
            Return False
        End If

        'Read number of lines
        Try
            Dim sReader As StreamReader = New StreamReader(fileinfo.FullName, Encoding.UTF8)
            Dim data As String = ""
            While (Not sReader.EndOfStream)
                data = sReader.ReadLine()
                aList.Add(data)
            End While

            sReader.Close()
            sReader.Dispose()
        Catch ex As Exception

        End Try

        'Check if lang file datainput is correct
        For i = 0 To aNumLines - 1
            If i < aList.Count Then
            Else
                aList.Add("MISSINGNAME")
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Releases the music alias and every sprite when the form is disposed.
    ''' </summary>
    Private Sub MenuForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        m_MenuMusic.CloseMedia()

        m_Background.CleanUp()
        m_StopBtn.CleanUp()
        m_Locked.CleanUp()

        CleanUpSpriteList(m_GameIconList)
        CleanUpSpriteList(m_TitleLetters)
    End Sub

    ''' <summary>
    ''' Uses the first icon's size for every grid cell, so it needs at least one loaded icon.
    ''' </summary>
    Private Sub SetupForm()
        'Background
        m_Background.SetHeight(Me.ClientRectangle.Height)
        m_Background.CenterRectX(Me.ClientRectangle)

        'Setup the 3x3 iconsize
        Dim h_space As Integer = 40 * g_WPerc
        Dim v_space As Integer = 40 * g_HPerc
        Dim w As Integer = m_GameIconList(0).m_Rect.Width
        Dim h As Integer = m_GameIconList(0).m_Rect.Height
        ' Row width is three icons plus two gaps; with w = 200 and a 40 gap, res = 680, and on a
        ' 1920-wide client the row starts at 960 - 340 = 620.
        Dim res As Integer = w * 3 + h_space * 2

        Dim o_x As Integer = (Me.ClientRectangle.Width * 0.5) - (res * 0.5)
        Dim o_y As Integer = (Me.ClientRectangle.Height * 0.18)

        For i = 0 To m_GameIconList.Count - 1
            m_GameIconList(i).SetPos(o_x, o_y)
            m_GameIconList(i).m_ID = i

            'Textoffset
            m_GameIconList(i).m_TextRect = Rectangle.Round(m_GameIconList(i).m_Rect)
            ' The caption box is a quarter of the icon height and twice its width. It is shifted
            ' left by half the icon width, which centres it, and starts 10 scaled pixels above the
            ' icon's bottom.
            m_GameIconList(i).m_TextRect.Height = m_GameIconList(i).m_Rect.Height * 0.25
            m_GameIconList(i).m_TextRect.Width *= 2
            m_GameIconList(i).m_TextRect.X -= m_GameIconList(i).m_TextRect.Width * 0.25
            m_GameIconList(i).m_TextRect.Y = m_GameIconList(i).m_Rect.Bottom - (10 * g_HPerc)

            m_GameIconList(i).SetText(m_GameNameList(m_MenuId * 9 + i), m_GameIconList(i).m_TextRect, Me)

            o_x += w + h_space
            ' After the third and sixth icons, x returns to the row start and y moves down one
            ' icon height plus the gap.
            If i = 2 Or i = 5 Then
                o_x = (Me.ClientRectangle.Width * 0.5) - (res * 0.5)
                o_y += h + v_space
            End If
        Next

        'Stop Button
        m_StopBtn.SetHeight(80 * g_HPerc)
        m_StopBtn.SetPos(10, 10)

        ' Called again after layout; LoadTitleLetters clears its list first, so rebuilding does
        ' not duplicate letters.
        LoadTitleLetters()
    End Sub

    Private Sub LoadTitleLetters()
        CleanUpSpriteList(m_TitleLetters)

        Dim title As String = m_TitleList(m_MenuId)

        Dim x As Integer = 0
        Dim sprite As SpriteClass
        For i = 0 To title.Length - 1
            Dim texture_letter As String = title.Substring(i, 1)
            Dim upper_lower As String = "upper"
            If texture_letter = texture_letter.ToLower Then
                upper_lower = "lower"
            End If
            texture_letter = texture_letter.ToLower


            sprite = New SpriteClass
            If texture_letter = " " Then
                ' A space takes the first letter's rectangle, so the title must not begin with a
                ' space.
                sprite.m_Rect = m_TitleLetters(0).m_Rect
            Else
                Dim path1 As String = AppPath() & "gfx\letters\" & upper_lower & "\" & texture_letter & "0.png"
                Dim path2 As String = AppPath() & "gfx\letters\" & upper_lower & "\" & texture_letter & "1.png"
                sprite.Load(path1, g_WPerc, g_HPerc, Me)
                sprite.Load(path2, g_WPerc, g_HPerc, Me)
            End If

            sprite.SetHeight(Me.ClientRectangle.Height * 0.12)
            ' Even positions start on frame 1, so letters alternate between their two images.
            If i Mod 2 = 0 Then
                sprite.SetFrame(1)
            End If

            x += sprite.m_Rect.Width
            m_TitleLetters.Add(sprite)
        Next

        ' Letters are centred as a row using the widths summed after sizing, and placed 1% below
        ' the top.
        Dim start_x As Integer = (Me.ClientRectangle.Width * 0.5) - (x * 0.5)
        For Each sprite In m_TitleLetters
            sprite.SetPos(start_x, Me.ClientRectangle.Height * 0.01)
            start_x += sprite.m_Rect.Width
        Next
    End Sub

    Private Sub MenuForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Every icon is reset to frame 0 and its caption hidden before the hovered one is highlighted.
    ''' Each caption box is invalidated so shown or hidden text repaints.
    ''' </summary>
    Private Sub MenuForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Me.Cursor = Cursors.Default

        'Change buttonframe if mouseover
        m_StopBtn.SetFrame(0)
        If m_StopBtn.IsUnder(e.X, e.Y) Then
            m_StopBtn.SetFrame(1)
            Me.Cursor = Cursors.Hand
        End If

        'Change gameicon if mouseover
        For Each sprite In m_GameIconList
            sprite.m_bTextVisible = False
            sprite.SetFrame(0)
            If sprite.IsUnder(e.X, e.Y) Then
                sprite.m_bTextVisible = True
                sprite.SetFrame(1)
                Me.Cursor = Cursors.Hand
            End If
            Me.Invalidate(Rectangle.Round(sprite.m_TextRect))
        Next
    End Sub

    Private Sub MenuForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        'Cancel will click before windowscreen is drawn!
        If m_InLoad Then Exit Sub


        If m_StopBtn.IsUnder(e.X, e.Y) Then
            Me.Close()
            Exit Sub
        End If

        For Each Sprite In m_GameIconList
            If Sprite.IsUnder(e.X, e.Y) Then
                ' Converts the icon's position to a 0-based game index, so page 2, icon 4 gives
                ' 22, while icon files are numbered from 1.
                Dim gameid As Integer = Sprite.m_ID + m_MenuId * m_NumPerPage 'Temp way to get icon_id to correct_id

                ' In demo mode each game can be started only once. Otherwise, an unlicensed page
                ' that is not time limited shows the licence dialog and rechecks the licence
                ' without starting a game.
                If g_Licence.ISDEMO Then
                    If g_Licence.IsPlayed(gameid) Then
                        MsgBox("Time limited demo", MsgBoxStyle.Information, g_Title)
                        Exit Sub
                    Else
                        g_Licence.m_DemoPlayed.Add(gameid)
                    End If
                ElseIf Not m_IsOpen And g_Licence.ISTIMELIMITED = False Then
                    LicenceForm.ShowDialog(Me)
                    LicenceForm.Dispose()
                    m_IsOpen = g_Licence.CheckLicence(m_MenuId)
                    Me.Refresh()
                    Exit Sub
                End If

                m_GameId = gameid
                Me.Close()
                Exit Sub
            End If
        Next
    End Sub

    Private Sub MenuForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics)

        For Each Sprite In m_GameIconList
            Dim gameid As Integer = Sprite.m_ID + m_MenuId * m_NumPerPage
            Sprite.Draw(e.Graphics)
            Sprite.DrawString(e.Graphics)
            ' Demo mode locks only already-played games; otherwise every icon is locked while the
            ' page is not licensed.
            If g_Licence.ISDEMO Then
                If g_Licence.IsPlayed(gameid) Then
                    m_Locked.DrawAt(e.Graphics, Sprite.m_Rect)
                End If
            ElseIf Not m_IsOpen Then
                m_Locked.DrawAt(e.Graphics, Sprite.m_Rect)
            End If
        Next
        For Each Sprite In m_TitleLetters
            Sprite.Draw(e.Graphics)
        Next

        m_StopBtn.Draw(e.Graphics)

        m_InLoad = False
    End Sub
End Class
