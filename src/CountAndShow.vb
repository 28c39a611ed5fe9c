' Runs a counting game: a theme image made of several frames sits beside three stacked sections,
' and each section shows a digit picture that the player must match by clicking an interface
' number. On load, graphics are loaded, then the layout is set, then NewGame picks a theme, loads
' its frames and draws three distinct target numbers whose range depends on the profile level.
' Each correct click advances the image one frame, moves the marker down one section and starts
' AnimTimer. When AnimTimer ticks and the image is on its last frame, NewGameTimer is started.
Imports System.Windows.Forms
Imports System

Public Class CountAndShow
    Inherits GameBaseForm

#Region "member data"
    ''' <summary>
    ''' Target numbers in section order, top to bottom; m_NumberIndex is the section being asked,
    ''' running from 0 to 3, where 3 means all three are answered.
    ''' </summary>
    Private m_NumberList As New List(Of Integer)
    Private m_NumberIndex As Integer = 0
    Private m_Image As New SpriteClass
    ''' <summary>
    ''' Holds nine frames loaded for digits 1 to 9 in order, so digit n is frame n - 1.
    ''' </summary>
    Private m_ImgNumbers As New SpriteClass
    Private m_SectionMarker As New SpriteClass
    ''' <summary>
    ''' Vertical centres of the three sections, filled by SetupForm and indexed the same way as
    ''' m_NumberList.
    ''' </summary>
    Private m_ImgNumYPos As New List(Of Integer)
#End Region

#Region "form stuff"
    Public Sub New()
        MyBase.New()

        m_GameBaseName = "numbers"
        m_GameName = "countandshow"
    End Sub

    ''' <summary>
    ''' The order matters: SetupForm positions m_ImgNumbers from the frames LoadGfx loaded, and
    ''' NewGame's marker placement reads m_ImgNumYPos, which SetupForm fills.
    ''' </summary>
    Private Sub ListenAndPoint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'load files
        LoadFiles()

        'load gfx stuff
        LoadGfx()

        'setup form
        SetupForm()

        'start game
        NewGame()
    End Sub

    Private Sub LoadFiles()

    End Sub

    Private Sub LoadGfx()
        'gui stuff
        m_Background.Load(AppPath() + "gfx\countandshow\background.png", g_WPerc, g_HPerc, Me)

        'sections stuff
        Dim i As Integer
        For i = 1 To 9
            m_ImgNumbers.Load(AppPath() + "gfx\countandshow\" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
        Next

        'section marker
        m_SectionMarker.Load(AppPath() + "gfx\countandshow\marker.png", g_WPerc, g_HPerc, Me)

        'common stuff
        LoadInterfaceNumbers()

        'falou icon anim
        LoadMascotAnim("speecha")
    End Sub

    Private Sub ListenAndPoint_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        'clean up image classes
        m_Image.CleanUp()
        m_ImgNumbers.CleanUp()
        m_SectionMarker.CleanUp()
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)

        'setup buttons
        ToogleCommonButtons(CBool(g_Profile.m_GameStopBtn(GetMixID())), CBool(g_Profile.m_NextBtn(GetMixID())), False, False)

        'setup extras
        ToogleCommonExtras(False, CBool(g_Profile.m_Mascot(GetMixID())))

        'positions
        m_Background.SetRect(Me.ClientRectangle)
        ' Only X is fixed here; Paint sets Y separately for each section it draws.
        m_ImgNumbers.CenterRectX(Me.ClientRectangle)

        ' At a client height of 600, the section centres are 150, 264 and 366.
        m_ImgNumYPos.Add(CInt(Me.ClientRectangle.Height * 0.25))
        m_ImgNumYPos.Add(CInt(Me.ClientRectangle.Height * 0.44))
        m_ImgNumYPos.Add(CInt(Me.ClientRectangle.Height * 0.61))
    End Sub
#End Region

#Region "game stuff"
    Overrides Sub NewGame()
        'set next theme
        NextTheme()

        'load image
        LoadImage()

        'setup game setup
        m_NumberList.Clear()
        ' Reset before SetMarkerPos so the marker starts at the top section; LoadImage has already
        ' run, and the marker's x comes from the new image's right edge.
        m_NumberIndex = 0

        'marker pos
        SetMarkerPos()

        'get numbers on screen
        Dim maxNumber As Integer = 4
        ' Level 0 draws from 1 to 4, level 1 from 1 to 6, and level 2 or any other value from 1 to
        ' 9.
        Select Case g_Profile.m_Level(GetMixID())
            Case 0
                maxNumber = 4
            Case 1
                maxNumber = 6
            Case 2
                maxNumber = 9
            Case Else
                maxNumber = 9
        End Select

        Dim i As Integer = 1
        Dim number As Integer
        ' Draws three distinct numbers from 1 to maxNumber, one per section. This loop only
        ' ends if maxNumber is at least 3; level 0 picks three of 1 to 4.
        Do
            ' Random.Next excludes its upper bound, so the +1 makes maxNumber itself
            ' possible.
            Dim rndNumber As Integer = m_Rnd.Next(1, maxNumber + 1)
            Dim bNewNumber As Boolean = True
            For Each number In m_NumberList
                If rndNumber = number Then
                    bNewNumber = False
                End If
            Next

            If bNewNumber Then
                m_NumberList.Add(rndNumber)
                ' i is one more than the count of accepted numbers, so the third accepted number
                ' ends the loop.
                i += 1
                If i > 3 Then
                    Exit Do
                End If
            End If
        Loop

        Refresh()
    End Sub

    Private Sub SetMarkerPos()
        ' After the third correct answer the index is 3, and the marker is hidden.
        If m_NumberIndex < 3 Then
            Dim x As Integer = CInt(m_Image.m_Rect.Right)
            ' Centres the marker on the section; with a centre of 264 and a marker height of 40, y
            ' is 244.
            Dim y As Integer = CInt(m_ImgNumYPos(m_NumberIndex) - m_SectionMarker.m_Rect.Height * 0.5)
            m_SectionMarker.m_bVisible = True
            m_SectionMarker.SetPos(x, y)
        Else
            m_SectionMarker.m_bVisible = False
        End If
    End Sub

    Private Sub LoadImage()
        'clean up last image loaded
        m_Image.CleanUp()

        'load files
        Dim dir As New IO.DirectoryInfo(m_ThemePath)
        Dim files() As IO.FileInfo = dir.GetFiles(m_ThemeName + "*.png")
        ' Directory listing order is not guaranteed, so the files are sorted by name, ignoring
        ' case.
        Array.Sort(files, Function(a, b) StringComparer.OrdinalIgnoreCase.Compare(a.Name, b.Name))
        ' Every file starting with the theme name becomes one frame, in name order.
        For Each aFile As IO.FileInfo In files
            m_Image.Load(aFile.FullName, g_WPerc, g_HPerc, Me)
        Next

        ' The image takes 70% of the client height, with its top at 5%.
        m_Image.SetHeight(CInt(Me.ClientRectangle.Height * 0.7), True)
        m_Image.m_Rect.Y = CSng(Me.ClientRectangle.Height * 0.05)
        m_Image.CenterRectX(Me.ClientRectangle)
    End Sub
#End Region

#Region "mouse click"
    Private Sub ListenAndPoint_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        'is on screen text/button?
        For Each sprite As SpriteClass In m_InterfaceNumbers
            ' The index check ignores clicks once all three sections are answered, so the list is
            ' never read past its end.
            If sprite.IsUnder(e.X, e.Y, False) AndAlso m_NumberIndex < m_NumberList.Count Then
                'right answer?
                If sprite.m_ID = m_NumberList(m_NumberIndex) Then
                    'play correct sound
                    m_CorrectSnd.PlayMedia(False, False)

                    'next frame in the image
                    m_Image.NextFrame(True, True)
                    ' SetMarkerPos reads the new index, so the marker moves to the next section or
                    ' is hidden after the third answer.
                    m_NumberIndex += 1

                    'marker pos
                    SetMarkerPos()

                    'refresh
                    Refresh()
                    ' Each correct click restarts this timer, so the last-frame check runs one
                    ' second after the most recent correct answer.
                    AnimTimer.Interval = 1000
                    AnimTimer.Start()
                Else
                    'play wrong sound
                    m_WrongSnd.PlayMedia(False, False)
                End If
            End If
        Next
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Stopped at once so that each start gives only a single tick.
        AnimTimer.Stop()

        'image last frame?
        If m_Image.IsLastFrame() Then
            'play next theme
            NewGameTimer.Interval = 100
            NewGameTimer.Tag = 2
            NewGameTimer.Start()
        End If
    End Sub
#End Region

#Region "paint"
    Private Sub ListenAndPoint_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        'backgrounds
        m_Background.Draw(e.Graphics, False)

        'theme image
        m_Image.Draw(e.Graphics, False)

        'mini images
        Dim i As Integer
        For i = 0 To m_NumberList.Count - 1
            ' Answered sections are skipped; with the index at 1, only the digits for sections 1
            ' and 2 are drawn.
            If i >= m_NumberIndex Then
                ' One sprite is reused for every section: for a target of 5 it shows frame 4, then
                ' it is moved to that section's centre before drawing.
                m_ImgNumbers.SetFrame(m_NumberList(i) - 1, False)
                m_ImgNumbers.m_Rect.Y = CSng(m_ImgNumYPos(i) - m_ImgNumbers.m_Rect.Height * 0.5)
                m_ImgNumbers.Draw(e.Graphics, False)
            End If
        Next

        'section marker
        m_SectionMarker.Draw(e.Graphics, False)

        'common stuff
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
    End Sub
#End Region

End Class
