''' <summary>
''' Runs a missing-letter game on an alphabet table. Each line of tableletters.txt loads as a pair
''' of sprites, a normal one and an alternate one, and the pairs are laid out in a grid. A share of
''' the letters, set by level, is then hidden. The hidden letters become active one at a time in
''' table order and the player types each one; on level 0 a timer first reads the table aloud up to
''' the active cell. When none are left, the same timer switches mode, swaps five cells to their
''' alternate sprites and then starts NewGameTimer. The two sprite collections and m_TableRects are
''' parallel and one-based, so item ix in each belongs to the same cell.
''' </summary>
Public Class Alphabet : Inherits GameBaseForm
    Private m_NormalLetters As New Collection
    Private m_FunnyLetters As New Collection
    ''' <summary>
    ''' Cell rectangles in row-major order, added by SetupAlfabetTable; Paint pairs item ix here
    ''' with item ix of m_NormalLetters.
    ''' </summary>
    Private m_TableRects As New Collection
    Private m_DrawPen As New Pen(Color.Black, 2F)

    ''' <summary>
    ''' One-based position of the next letter the level-0 read-aloud speaks. Only NewGame resets it,
    ''' so each newly active letter continues reading from where the previous pass stopped.
    ''' </summary>
    Private m_LetterIndex As Integer = 1
    ''' <summary>
    ''' Counts the alternate sprites shown so far in the end sequence; m_FunnyIndex 0 means no start
    ''' cell has been picked yet.
    ''' </summary>
    Private m_NumFunny As Integer = 0
    Private m_FunnyIndex As Integer = 0
    ''' <summary>
    ''' A Tag of 1 selects read-aloud mode, and any other value selects the end sequence; see
    ''' ShowTimer_Tick.
    ''' </summary>
    Private m_ShowTimer As New Timer
    ''' <summary>
    ''' NewGame overwrites this before it is used.
    ''' </summary>
    Private m_NumMissingPerc As Integer = 50
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_GameBaseName = "letters"
        m_GameName = "alphabet"
    End Sub

    Private Sub MissingLetterForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters here: LoadGfx must fill the letter collections before SetupForm sizes the
        ' grid from their count, and NewGame needs both.
        AddHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick
        LoadGfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() & "gfx\alphabet\background.png", g_WPerc, g_HPerc, Me)
        ' The profile's capital setting for this game selects the letter image path before any
        ' images are loaded.
        SetLetterPath(g_Profile.m_Capital(GetMixID) <> 0)
        Dim aList As New List(Of String)
        Dim aFile As String
        Dim aLetter As SpriteClass
        Dim aFunny As SpriteClass
        LoadLangList(aList, "tableletters.txt")
        For Each aFile In aList
            aLetter = LoadLetterImage(Me, aFile, True, False)
            ' The second sprite is loaded with the alternate flags; both are added at the same
            ' index so they stay paired.
            aFunny = LoadLetterImage(Me, aFile, False, True)
            m_NormalLetters.Add(aLetter)
            m_FunnyLetters.Add(aFunny)
        Next
        LoadMascotAnim("speecha")
    End Sub

    Private Sub MissingLetterForm_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Timers stop before the handler is removed and the sprites are cleaned up.
        StopTimers()
        RemoveHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick
        CleanUpSpriteColl(m_NormalLetters)
        CleanUpSpriteColl(m_FunnyLetters)
        m_DrawPen.Dispose()
    End Sub
    Private Sub StopTimers()
        NewGameTimer.Stop()
        m_ShowTimer.Stop()
    End Sub
    Private Sub SetupForm()
        SetupCommonInterface(Me, False)
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID) <> 0, g_Profile.m_NextBtn(GetMixID) <> 0, False, True)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID) <> 0, g_Profile.m_Mascot(GetMixID) <> 0)
        m_Background.SetRect(ClientRectangle)
        ' The table takes the middle 70% of the width and 80% of the height. For example, a
        ' 1000x700 client area gives a rectangle at (150,70) sized 700x560.
        Dim aRect As Rectangle = ClientRectangle
        aRect.Width = CInt(Me.ClientRectangle.Width * 0.7)
        aRect.Height = CInt(Me.ClientRectangle.Height * 0.8)
        aRect.X = CInt(Me.ClientRectangle.Width * 0.15)
        aRect.Y = CInt(Me.ClientRectangle.Height * 0.1)
        SetupAlfabetTable(aRect)
    End Sub
    Private Sub SetupAlfabetTable(ByVal aRect As Rectangle)
        Dim aCellRect As Rectangle = aRect
        Dim aCtr As Integer = 0
        Dim aCol As Integer
        Dim aRow As Integer
        ' Exactly 25 letters give a 5x5 grid; any other count uses 4 rows of 7, which holds up to
        ' 28 cells.
        If m_NormalLetters.Count = 25 Then
            aRow = 5
            aCol = 5
        Else
            aRow = 4
            aCol = 7
        End If
        ' Continuing the example, a 7-column grid gives cells 700/7 = 100 wide and 560/4 = 140
        ' high.
        aCellRect.Width = CInt(aCellRect.Width / aCol)
        aCellRect.Height = CInt(aCellRect.Height / aRow)
        Dim aSource As SpriteClass = Nothing
        Dim aFunny As SpriteClass = Nothing
        For ix As Integer = 1 To m_NormalLetters.Count
            aSource = CType(m_NormalLetters(ix), SpriteClass)
            aSource.PlaceInRect(aCellRect, 0, True)
            aSource.SetImageHeight(90)
            aFunny = CType(m_FunnyLetters(ix), SpriteClass)
            aFunny.PlaceInRect(aCellRect, 0, True)
            aFunny.SetImageHeight(90)
            ' When the alternate sprite is wider, moving it left by half the difference centres it
            ' over the normal letter; 80 against 60 moves it 10 to the left.
            If (aFunny.m_Rect.Width > aSource.m_Rect.Width) Then
                aFunny.m_Rect.X -= (aFunny.m_Rect.Width - aSource.m_Rect.Width) / 2
            End If
            m_TableRects.Add(aCellRect)
            aCellRect.X += aCellRect.Width
            aCtr += 1
            ' After aCol cells, x returns to the table's left edge and y moves down one row.
            If aCtr = aCol Then
                aCtr = 0
                aCellRect.X = aRect.X
                aCellRect.Y += aCellRect.Height
            End If
        Next
    End Sub
    Public Overrides Sub NewGame()
        StopTimers()
        m_NumMissingPerc = 60
        m_LetterIndex = 1
        ' Levels 0, 1 and 2 give 20, 40 and 60 percent; any other level keeps 60.
        If g_Profile.m_Level(GetMixID) = 0 Then m_NumMissingPerc = 20
        If g_Profile.m_Level(GetMixID) = 1 Then m_NumMissingPerc = 40
        If g_Profile.m_Level(GetMixID) = 2 Then m_NumMissingPerc = 60
        ' CInt rounds to the nearest whole number, with halves going to the even one. For example,
        ' 28 letters at 40% gives 11.2, so 11 are hidden, and 25 letters at 20% gives 5.
        Dim aNumMissingLetters As Integer = CInt(m_NormalLetters.Count * m_NumMissingPerc / 100)
        ResetTable()
        Dim aLetter As SpriteClass
        ' Draws random one-based indexes until that many distinct visible letters are hidden.
        ' Picks that are already hidden are simply retried, and the loop ends because at most 60%
        ' of the table is ever requested.
        While aNumMissingLetters > 0
            aLetter = CType(m_NormalLetters.Item(m_Rnd.Next(1, m_NormalLetters.Count + 1)), SpriteClass)
            If aLetter.m_bVisible Then
                aLetter.m_bVisible = False
                aNumMissingLetters -= 1
            End If
        End While
        SetNextActive()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Shows every normal letter and hides every alternate one, which undoes both the hidden
    ''' letters and the end-sequence swaps.
    ''' </summary>
    Private Sub ResetTable()
        Dim aLetter As SpriteClass
        Dim aFunny As SpriteClass
        For ix As Integer = 1 To m_NormalLetters.Count
            aLetter = CType(m_NormalLetters.Item(ix), SpriteClass)
            aFunny = CType(m_FunnyLetters.Item(ix), SpriteClass)
            aLetter.m_bVisible = True
            aFunny.m_bVisible = False
        Next
    End Sub
    ''' <summary>
    ''' The first loop reveals the letter just answered and clears every active flag. The second
    ''' loop activates the first hidden letter in table order. The function returns False when
    ''' nothing is hidden, which KeyPress uses to end the round.
    ''' </summary>
    Private Function SetNextActive() As Boolean
        For Each aLetter As SpriteClass In m_NormalLetters
            If aLetter.m_bActive Then aLetter.m_bVisible = True
            aLetter.m_bActive = False
        Next
        For Each aLetter As SpriteClass In m_NormalLetters
            If Not aLetter.m_bVisible Then
                aLetter.m_bActive = True
                ' On level 0, each activation restarts the read-aloud from m_LetterIndex, with a
                ' one-second first interval.
                If g_Profile.m_Level(GetMixID) = 0 Then
                    m_ShowTimer.Tag = 1
                    m_ShowTimer.Interval = 1000
                    m_ShowTimer.Start()
                End If
                Return True
            End If
        Next
        Return False
    End Function
    Private Function GetActiveLetter() As Char
        For Each aLetter As SpriteClass In m_NormalLetters
            If aLetter.m_bActive Then
                Return CChar(aLetter.m_Text)
            End If
        Next
        ' With nothing active this returns the zero Char, which no typed letter equals, so keys
        ' pressed after the round ends only play the wrong sound.
        Return Nothing
    End Function
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        ToogleCommonInterface(isVisible)
        m_MainFrame.m_bVisible = False
        m_SaveBtn.m_bVisible = False
        Me.Refresh()
    End Sub
    Private Sub MissingLetterForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Both sides of the comparison are uppercased, so matching ignores case.
        Dim aUCKey As Char = UCase(e.KeyChar)
        If Not Char.IsLetter(aUCKey) Then Exit Sub
        If CStr(aUCKey) = " " Or CStr(aUCKey) = "" Then Exit Sub
        If aUCKey = UCase(GetActiveLetter()) Then
            PlayActiveLetter()
            If Not SetNextActive() Then
                ' Tag 0 with a 1.5 second delay puts the timer into the end sequence.
                m_ShowTimer.Tag = 0
                m_ShowTimer.Interval = 1500
                m_ShowTimer.Start()
            End If
            Me.Refresh()
        Else
            m_WrongSnd.PlayMedia(False, False)
        End If
    End Sub
    Private Sub PlayActiveLetter()
        For Each aLetter As SpriteClass In m_NormalLetters
            If aLetter.m_bActive Then
                aLetter.PlaySpeech()
                Exit Sub
            End If
        Next
    End Sub
    Private Sub MissingLetterForm_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            ' The interface is hidden while printing, and ToogleInterface keeps the main frame and
            ' save button hidden even when showing it again.
            ToogleInterface(False)
            PrintForm()
            ToogleInterface(True)
            Exit Sub
        End If
        For Each aLetter As SpriteClass In m_NormalLetters
            If aLetter.IsUnder(e.X, e.Y, True) Then
                aLetter.PlaySpeech()
                Exit Sub
            End If
        Next
    End Sub
    Private Sub MissingLetterForm_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        For Each aLetter As SpriteClass In m_NormalLetters
            If aLetter.IsUnder(e.X, e.Y, True) Then
                Me.Cursor = Cursors.Hand
            End If
        Next
    End Sub
    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_ShowTimer.Tag = 1 Then
            ' While help speech is playing, the tick does nothing and tries again at the current
            ' interval.
            If m_HelpSpeech.IsPlaying() Then Exit Sub
            Dim aLetter As SpriteClass = CType(m_NormalLetters(m_LetterIndex), SpriteClass)
            ' The next tick waits for this letter's SpeechLen plus 500, so speeches do not
            ' overlap.
            m_ShowTimer.Interval = CInt(aLetter.SpeechLen() + 500)
            aLetter.PlaySpeech()
            m_LetterIndex += 1
            ' Reading stops once the active letter itself has been spoken, so it covers the
            ' letters up to and including the missing one.
            If aLetter.m_bActive Then m_ShowTimer.Stop()
            If m_LetterIndex <= m_NormalLetters.Count Then
                Dim aNextLetter As SpriteClass = CType(m_NormalLetters(m_LetterIndex), SpriteClass)
                ' Adding 3000 before the active letter puts a pause ahead of it. For example, with
                ' letter 4 active, ticks speak 1, 2 and 3, the wait after 3 includes the extra
                ' 3000, and the next tick speaks 4 and stops.
                If aNextLetter.m_bActive Then m_ShowTimer.Interval += 3000
            End If
        Else
            ' Five ticks each swap one cell, starting from a random cell and wrapping from the
            ' last index back to 1.
            If m_NumFunny < 5 Then
                If m_FunnyIndex = 0 Then
                    Dim aRndGen As New Random(Date.Now.Millisecond)
                    m_FunnyIndex = aRndGen.Next(1, m_NormalLetters.Count + 1)
                End If
                Dim aFunny As SpriteClass = CType(m_FunnyLetters(m_FunnyIndex), SpriteClass)
                Dim aNormal As SpriteClass = CType(m_NormalLetters(m_FunnyIndex), SpriteClass)
                aNormal.m_bVisible = False
                aFunny.m_bVisible = True
                m_NumFunny += 1
                m_FunnyIndex += 1
                If m_FunnyIndex > m_FunnyLetters.Count Then m_FunnyIndex = 1
                Me.Refresh()
                m_ShowTimer.Interval = CInt(aNormal.SpeechLen() + 500)
                aNormal.PlaySpeech()
            Else
                ' The sixth tick resets the counters, so the next round picks a new start cell,
                ' and then starts NewGameTimer with a one-second interval.
                m_ShowTimer.Stop()
                m_NumFunny = 0
                m_FunnyIndex = 0
                NewGameTimer.Interval = 1000
                NewGameTimer.Start()
            End If
        End If
    End Sub
    Private Sub MissingLetterForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        m_Background.Draw(e.Graphics, False)
        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
        Dim aRect As Rectangle
        ' Cells are filled and outlined before any sprite is drawn, so the letters appear on top;
        ' the active cell is light cyan.
        For ix As Integer = 1 To m_TableRects.Count
            aRect = CType(m_TableRects.Item(ix), Rectangle)
            Dim aLetter As SpriteClass = CType(m_NormalLetters(ix), SpriteClass)
            If aLetter.m_bActive Then
                e.Graphics.FillRectangle(Brushes.LightCyan, aRect)
            Else
                e.Graphics.FillRectangle(Brushes.White, aRect)
            End If
            ' m_Data(0) = 1 is set outside this file; it highlights the cell for a single paint
            ' and is cleared here.
            If aLetter.m_Data(0) = 1 Then
                e.Graphics.FillRectangle(Brushes.LightCyan, aRect)
                aLetter.m_Data(0) = 0
            End If
            e.Graphics.DrawRectangle(m_DrawPen, aRect)
        Next
        For Each aLetter As SpriteClass In m_NormalLetters
            aLetter.Draw(e.Graphics, True)
        Next
        ' Alternate sprites are drawn last, so a swapped-in one sits on top of its cell.
        For Each aFunny As SpriteClass In m_FunnyLetters
            aFunny.Draw(e.Graphics, True)
        Next
    End Sub
End Class
