' Counting game: the player clicks a number button and the form shows that many copies of the
' current word's picture on a three-by-three grid, along with a large numeral image. AnimTimer
' then reveals the pictures one per tick while counting aloud. It tracks its stage in Tag, from 0
' to 4: sound load and total, per-picture reveal, word sound effect, total again, then the spoken
' word. At the end it starts NewGameTimer. SetupForm must run before any click, because
' CreatePositions reads the nine grid cells it builds. NewGame halts the sequence and takes the
' next word.
Imports System.IO
Public Class TypeANumber : Inherits GameBaseForm
    'game variables
    Private m_WordData As WordDataClass
    Private m_BigNumber As New SpriteClass
    Private m_Images As New List(Of SpriteClass)
    ''' <summary>
    ''' Nine grid cells in row order, built once by SetupForm: index 4 is the centre cell and index
    ''' 8 is the bottom-right cell.
    ''' </summary>
    Private m_ImagePos As New List(Of Rectangle)
    Private m_BigNumPos As New Rectangle
    Private m_BgColor As Color = Color.LightBlue
    ''' <summary>
    ''' Divides 60% of the width and 65% of the height to give each grid cell's size.
    ''' </summary>
    Private m_NumPerRow As Integer = 3
    Private m_FrameTime As Integer = 150
    ''' <summary>
    ''' Separate players let the count, the word and its sound effect each be opened and timed
    ''' independently.
    ''' </summary>
    Private m_NumberSpeech As New MMedia : Private m_WordSpeech As New MMedia
    Private m_WordSfx As New MMedia
    Public Sub New()
        m_GameBaseName = "numbers" : m_GameName = "typeanumber"
    End Sub
    Private Sub TypeANumber_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The word list must be loaded before NewGame, which pulls the first word from it.
        LoadLevelWordList(True) : CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID))
        LoadGfx() : SetupForm() : NewGame()
    End Sub
    Private Sub LoadGfx()
        ' Next(0, 6) picks one of six backgrounds, numbered 0 to 5.
        m_Background.Load(AppPath() & "gfx\backgrounds\numbermix" & m_Rnd.Next(0, 6) & ".png", g_WPerc, g_HPerc, Me)
        LoadInterfaceNumbers() : LoadMascotAnim("speecha")
    End Sub
    Private Sub TypeANumber_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The timer is stopped first so no tick touches sprites that are being released.
        AnimTimer.Stop() : m_BigNumber.CleanUp() : CleanUpSpriteList(m_Images)
        m_NumberSpeech.CloseMedia() : m_WordSpeech.CloseMedia() : m_WordSfx.CloseMedia()
    End Sub
    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), _
                            False, False) : ToogleCommonExtras(g_Profile.m_Star(GetMixID), g_Profile.m_Mascot(GetMixID))
        m_Background.SetRect(ClientRectangle)
        '
        'numbers graphcs rects
        Dim w, h, x, y As Single : Dim b As Integer = 1 : Dim r As Rectangle
        ' For example, a 900 by 600 client gives cells of 900*0.6/3 = 180 by 600*0.65/3 = 130
        ' pixels.
        w = ClientRectangle.Width * 0.6 / m_NumPerRow : h = ClientRectangle.Height * 0.65 / m_NumPerRow
        x = ClientRectangle.Width * 0.1 : y = ClientRectangle.Height * 0.08
        Do
            r = New Rectangle(x, y, w, h) : m_ImagePos.Add(r) : x += w
            ' After the third and sixth cells, x returns to the left margin and y drops one row,
            ' so nine cells form three rows of three.
            If b = 3 Or b = 6 Then y += h : x = ClientRectangle.Width * 0.1
            b += 1
        Loop Until b > 9
        '
        'big number
        m_BigNumPos.Width = ClientRectangle.Width - m_ImagePos(8).Right - m_ISideWidth
        m_BigNumPos.Height = ClientRectangle.Height * 0.5
        m_BigNumPos.X = m_ImagePos(8).Right : m_BigNumPos.Y = ClientRectangle.Height * 0.11

    End Sub
    Public Overrides Sub SetupMascot()
        m_Mascot.SetHeight(ClientRectangle.Height * 0.22, True)
        m_Mascot.m_Rect.Y = ClientRectangle.Height * 0.75
        m_Mascot.m_Rect.X = ClientRectangle.Width - m_Mascot.m_Rect.Width - 50 * g_WPerc
    End Sub
    Public Overrides Sub NewGame()
        ' Tag 0 restarts the sequence, and an Interval of 1 makes the first tick follow a click
        ' almost at once.
        AnimTimer.Stop() : AnimTimer.Tag = 0 : AnimTimer.Interval = 1 : m_WordData = m_WordList.NextWord()
        CleanUpSpriteList(m_Images) : m_BigNumber.CleanUp() : Refresh()
    End Sub
    Public Sub CreateImages(ByVal aNumber As Integer)
        '
        'clean up before creating
        m_BigNumber.CleanUp() : CleanUpSpriteList(m_Images)
        ' aNumber is expected to be 1 to 9; CreatePositions returns exactly aNumber rectangles for
        ' each of those values.
        Dim position As New List(Of Rectangle) : position = CreatePositions(aNumber)
        For i As Integer = 1 To aNumber
            Dim imagestr As String = ""
            Dim image As New SpriteClass
            '
            ' load all possible images
            Dim basestr As String = AppPath() & "gfx\images\" & m_WordData.imageStr
            ' The base image becomes the first frame. Extra frames with suffixes 1 to 5 are
            ' appended up to the first missing file, so cat.png, cat1.png, cat2.png would give
            ' three frames.
            imagestr = basestr : image.Load(imagestr, g_WPerc, g_HPerc, Me)
            For z As Integer = 1 To 5
                imagestr = basestr.Replace(".png", z.ToString & ".png")
                If Not File.Exists(imagestr) Then Exit For
                image.Load(imagestr, g_WPerc, g_HPerc, Me)
            Next
            '
            'place images in appropriate position
            image.m_ID = i : image.m_Speech = m_WordData.speech : image.m_Speech = g_SpeechPath & image.m_Speech
            ' Each picture starts hidden; AnimTimer reveals them one at a time.
            image.PlaceInRect(position(i - 1), 0, True) : image.m_bVisible = False : m_Images.Add(image)
        Next
        ' load big number
        m_BigNumber.Load(AppPath() & "gfx\numbers\large\" & aNumber & "b.png", g_WPerc, g_HPerc, Me)
        m_BigNumber.PlaceInRect(m_BigNumPos, 0, True)
    End Sub
    ''' <summary>
    ''' Lays out dice-like patterns from the nine cells. Shifted rectangles keep the cell size. In
    ''' case 2, with 180 by 130 cells, cell 0 at (90, 48) moves to (180, 113).
    ''' </summary>
    Private Function CreatePositions(ByVal aNumber As Integer) As List(Of Rectangle)
        Dim r As New List(Of Rectangle) : Dim w As Integer = m_ImagePos(0).Width : Dim h As Integer = m_ImagePos(0).Height
        Select Case aNumber
            Case 1
                r.Add(m_ImagePos(4))
            Case 2
                r.Add(New Rectangle(m_ImagePos(0).X + w * 0.5, m_ImagePos(0).Y + h * 0.5, w, h))
                r.Add(New Rectangle(m_ImagePos(4).X + w * 0.5, m_ImagePos(4).Y + h * 0.5, w, h))
            Case 3
                r.Add(m_ImagePos(0)) : r.Add(m_ImagePos(4)) : r.Add(m_ImagePos(8))
            Case 4
                r.Add(New Rectangle(m_ImagePos(0).X + (w * 0.3), m_ImagePos(0).Y + (h * 0.25), w, h))
                r.Add(New Rectangle(m_ImagePos(1).X + (w * 0.6), m_ImagePos(1).Y + (h * 0.25), w, h))
                r.Add(New Rectangle(m_ImagePos(3).X + (w * 0.3), m_ImagePos(3).Y + (h * 0.75), w, h))
                r.Add(New Rectangle(m_ImagePos(4).X + (w * 0.6), m_ImagePos(4).Y + (h * 0.75), w, h))
            Case 5
                r.Add(m_ImagePos(0)) : r.Add(m_ImagePos(2)) : r.Add(m_ImagePos(4))
                r.Add(m_ImagePos(6)) : r.Add(m_ImagePos(8))
            Case 6
                r.Add(New Rectangle(m_ImagePos(0).X, m_ImagePos(0).Y + (h * 0.25), w, h))
                r.Add(New Rectangle(m_ImagePos(1).X, m_ImagePos(1).Y + (h * 0.25), w, h))
                r.Add(New Rectangle(m_ImagePos(2).X, m_ImagePos(2).Y + (h * 0.25), w, h))
                r.Add(New Rectangle(m_ImagePos(3).X, m_ImagePos(3).Y + (h * 0.75), w, h))
                r.Add(New Rectangle(m_ImagePos(4).X, m_ImagePos(4).Y + (h * 0.75), w, h))
                r.Add(New Rectangle(m_ImagePos(5).X, m_ImagePos(5).Y + (h * 0.75), w, h))
            Case 7
                r.Add(m_ImagePos(0)) : r.Add(m_ImagePos(1)) : r.Add(m_ImagePos(2)) : r.Add(m_ImagePos(4))
                r.Add(m_ImagePos(6)) : r.Add(m_ImagePos(7)) : r.Add(m_ImagePos(8))
            Case 8
                r.Add(m_ImagePos(0)) : r.Add(m_ImagePos(1)) : r.Add(m_ImagePos(2))
                r.Add(New Rectangle(m_ImagePos(3).X + (w * 0.5), m_ImagePos(3).Y, w, h))
                r.Add(New Rectangle(m_ImagePos(5).X - (w * 0.5), m_ImagePos(3).Y, w, h))
                r.Add(m_ImagePos(6)) : r.Add(m_ImagePos(7)) : r.Add(m_ImagePos(8))
            Case 9
                ' Nine uses every cell and returns the grid list itself rather than a new list.
                Return m_ImagePos
        End Select
        Return r
    End Function
    Private Sub TypeANumber_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseClick
        ' Clicks are ignored while a sequence plays or the next round is pending.
        If AnimTimer.Enabled Or NewGameTimer.Enabled Then Exit Sub
        For Each num As SpriteClass In m_InterfaceNumbers
            ' A number button's m_ID is the count of pictures to show.
            If num.IsUnder(e.X, e.Y, False) Then CreateImages(num.m_ID) : AnimTimer.Start()
        Next
    End Sub
    Private Sub LoadNumberSpeech(ByVal aNumber As Integer)
        Dim s As String
        ' One picture plays a singular recording, looked up by the word's lowercase plural. Other
        ' counts play the numbered file.
        If aNumber = 1 Then
            s = g_SpeechPath & "singular\" & m_WordData.plural.ToLower & ".wav"
        Else
            s = g_SpeechPath & "numbers\" & aNumber.ToString & ".wav"
        End If
        m_NumberSpeech.OpenMedia(s)
    End Sub
    Private Sub LoadWordSpeech()
        Dim s As String = g_SpeechPath & m_WordData.speech
        ' With more than one picture the plural recording is used, so dog.wav becomes dog2.wav.
        If m_Images.Count > 1 Then s = s.Replace(".wav", "2.wav")
        m_WordSpeech.OpenMedia(s)
    End Sub
    Private Sub LoadWordSfx()
        Dim s As String = AppPath() & "sfx\images\" & m_WordData.sfx
        If Not File.Exists(s) Then _
        s = AppPath() & "sfx\typeanumber\sound" & m_Rnd.Next(1, 5) & ".wav"
        m_WordSfx.OpenMedia(s)
    End Sub
    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles AnimTimer.Tick
        'show image frames
        For Each item As SpriteClass In m_Images
            If item.m_bVisible Then item.NextFrame(True, True)
        Next
        '
        'play big number/first number sound
        Select Case AnimTimer.Tag
            Case 0
                AnimTimer.Tag = 1 : m_BigNumber.Invalidate() : LoadWordSfx()
                ' With a single picture the interval stays at 1, so stage 1 reveals it immediately
                ' without first saying the total.
                If m_Images.Count > 1 Then
                    ' Each wait is the clip's length plus a pause, so the next stage starts only
                    ' after the audio ends.
                    LoadNumberSpeech(m_Images.Count) : AnimTimer.Interval = m_NumberSpeech.Length() + 500
                    m_NumberSpeech.PlayMedia(False, False)
                End If
            Case 1
                '
                'next number show
                For i As Integer = 0 To m_Images.Count - 1
                    If Not m_Images(i).m_bVisible Then
                        m_Images(i).m_bVisible = True : m_Images(i).Invalidate()
                        LoadNumberSpeech(i + 1) : AnimTimer.Interval = m_NumberSpeech.Length() + 500
                        m_NumberSpeech.PlayMedia(False, False) : Exit Sub
                    End If
                Next
                'play word sfx
                AnimTimer.Interval = m_WordSfx.Length() + 500 : m_WordSfx.PlayMedia(False, False) : AnimTimer.Tag = 2
            Case 2
                    ' Repeats the total count before the word is spoken.
                    AnimTimer.Tag = 3 : LoadNumberSpeech(m_Images.Count)
                    AnimTimer.Interval = m_NumberSpeech.Length() + 100
                    m_NumberSpeech.PlayMedia(False, False)
            Case 3
                    AnimTimer.Tag = 4 : LoadWordSpeech()
                    AnimTimer.Interval = m_WordSpeech.Length() + 100
                    m_WordSpeech.PlayMedia(False, False)
            Case 4
                ' Hands control to NewGameTimer with its own Tag reset to 0.
                AnimTimer.Stop()
                NewGameTimer.Tag = 0 : NewGameTimer.Start()
        End Select
    End Sub
    Private Sub TypeANumber_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False) : DrawCommonMainFrame(e.Graphics) : DrawCommonButtons(e.Graphics)
        ' Pictures are drawn before the big numeral, so the numeral stays on top where they
        ' overlap.
        For Each item As SpriteClass In m_Images
            item.Draw(e.Graphics, False)
        Next : m_BigNumber.Draw(e.Graphics, False)
    End Sub
End Class
