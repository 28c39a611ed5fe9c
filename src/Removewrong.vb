''' <summary>
''' Runs an odd-one-out round. Word lists for six categories are loaded and shuffled. NewGame then
''' lays out 4, 6 or 8 pictures in two rows: all but one come from one randomly chosen list, and the
''' last comes from a different list. Clicking the outsider plays a success sound, and AnimTimer
''' slides it off screen before starting NewGameTimer; clicking any other picture plays the wrong
''' sound. Each sprite's m_ID holds which group it belongs to.
''' </summary>
Public Class RemoveWrong
    Inherits GameBaseForm

    ''' <summary>
    ''' One shuffled WordList per category, in the order of the file names in Load; NewGame chooses
    ''' categories by index into this list.
    ''' </summary>
    Dim m_WordLists As New List(Of WordList)
    Dim m_Images As New List(Of SpriteClass)
    ''' <summary>
    ''' Holds the full path of every remove*.wav found by LoadSfx; NewGame indexes this at random,
    ''' so at least one such file must exist.
    ''' </summary>
    Dim m_CorrectSounds As New List(Of String)

    Dim m_NumImages As Integer = 4
    ''' <summary>
    ''' Counts down in NewGame's layout loop: while it is above zero, each new picture comes from
    ''' the chosen category.
    ''' </summary>
    Dim m_NumCorrect As Integer = 1
    ''' <summary>
    ''' The outsider picture once it has been clicked; AnimTimer_Tick moves it, so it must be set
    ''' before the timer starts.
    ''' </summary>
    Dim m_CorrectImg As SpriteClass = Nothing

    Sub New()

        m_GameBaseName = "puzzle"
        m_GameName = "removewrong"

    End Sub

    ''' <summary>
    ''' If any list fails to load, the form closes and nothing else is set up, so NewGame never runs
    ''' with a partial set of categories.
    ''' </summary>
    Private Sub TeddyRemoveWrong_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim aFilenames() As String = {"memvehicles", "memflowers", "memmushrooms", "memclothes", "memfurniture", "membirds"}

        For Each aListName In aFilenames
            Dim aWordList As New WordList
            If aWordList.LoadWordList(g_WordListPath & aListName & ".dat", False) = False Then
                Me.Close()
                Return
            End If
            aWordList.Shuffle()
            m_WordLists.Add(aWordList)
        Next

        LoadGfx()
        LoadSfx()
        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadSfx()
        Dim aSounds() As String
        aSounds = System.IO.Directory.GetFiles(AppPath() & "sfx\removewrong\", "remove*.wav")

        For Each aSound In aSounds
            m_CorrectSounds.Add(aSound)
        Next
    End Sub

    Private Sub LoadGfx()
        LoadMascotAnim("speecha")
    End Sub

    ''' <summary>
    ''' Releases the pictures and each word list when the form goes away.
    ''' </summary>
    Private Sub TeddyRemoveWrong_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        CleanUpSpriteList(m_Images)

        For Each aWordList In m_WordLists
            aWordList.CleanUp()
        Next
    End Sub

    Private Sub SetupForm()
        SetupCommonInterface(Me, False)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(Me.GetMixID()), g_Profile.m_NextBtn(Me.GetMixID()), False, False)
        ToogleCommonExtras(g_Profile.m_Star(Me.GetMixID()), g_Profile.m_Mascot(Me.GetMixID()))
    End Sub

    Public Overrides Sub NewGame()
        ' Stopping the timer before clearing m_CorrectImg keeps a pending tick from using a
        ' picture from the previous round.
        AnimTimer.Stop()
        m_CorrectImg = Nothing
        CleanUpSpriteList(m_Images)
        m_Background.CleanUp()
        ' One of seven backgrounds, bg0 to bg6, is picked each round.
        m_Background.Load(AppPath() & "gfx\removewrong\bg" & m_Rnd.Next(0, 7) & ".png", g_WPerc, g_HPerc, Me)

        'set number of images
        Select Case g_Profile.m_Level(Me.GetMixID())
            Case 0 : m_NumImages = 4
            Case 1 : m_NumImages = 6
            Case 2 : m_NumImages = 8
            ' Any level other than 0, 1 or 2 picks one of the three sizes at random.
            Case Else
                Dim aNumbers() As Integer = {4, 6, 8}
                m_NumImages = aNumbers(m_Rnd.Next(0, aNumbers.Length))
        End Select
        ' Exactly one picture is the outsider; with 6 pictures, 5 come from the chosen category.
        m_NumCorrect = m_NumImages - 1

        ' The Do ... Loop Until below can only end if there are at least two word lists.
        Dim aCorrectIndex As Integer = m_Rnd.Next(0, m_WordLists.Count)


        Dim aHeight, aWidth, nX, nY As Integer
        Dim aRow, aPerRow, aPadding, aRowWidth As Integer
        aRow = 0
        ' Pictures are split over two rows: 4, 6 and 8 give 2, 3 and 4 per row.
        aPerRow = CInt(m_NumImages * 0.5)
        ' Each row's cells share 55% of the client width, or 40% with four pictures, and the
        ' padding is 30% of a cell. For a 1000 px client with 6 pictures: aWidth = 183, aPadding =
        ' 55, aRowWidth = 3*183 + 2*55 = 659, and nX starts at 170 so the row is centred.
        aWidth = CInt(Me.ClientRectangle.Width * 0.55 / aPerRow)
        If m_NumImages = 4 Then
            aWidth = CInt(Me.ClientRectangle.Width * 0.4 / aPerRow)
        End If
        aPadding = CInt(aWidth * 0.3)
        aRowWidth = aWidth * aPerRow + (aPerRow - 1) * aPadding
        nX = CInt(Me.ClientRectangle.Width * 0.5 - aRowWidth * 0.5)
        nY = CInt(Me.ClientRectangle.Height * 0.1)
        ' Each row is 40% of the client height and the first starts at 10%, so the two rows span
        ' 10% to 90%.
        aHeight = CInt(Me.ClientRectangle.Height * 0.4)

        For n = 1 To m_NumImages
            Dim aRect As New Rectangle(nX, nY, aWidth, aHeight)
            Dim aIndex As Integer = 0
            ' Because the countdown runs first, the outsider is always the last picture created
            ' and lands in the bottom-right cell before the list goes through
            ' ShuffleSpriteListPos.
            If m_NumCorrect > 0 Then
                aIndex = aCorrectIndex
                m_NumCorrect -= 1
            Else
                Do
                    aIndex = m_Rnd.Next(0, m_WordLists.Count)
                Loop Until aIndex <> aCorrectIndex
            End If

            Dim aWord As WordDataClass = m_WordLists(aIndex).NextWord()
            Dim aSprite As New SpriteClass()
            aSprite.Load(AppPath() & "gfx\images\" & aWord.imageStr, g_WPerc, g_HPerc, Me)
            aSprite.m_Speech = g_SpeechPath & aWord.word & ".wav"
            'center in rect
            aSprite.PlaceInRect(aRect, 0, True)

            ' m_ID 1 marks a member of the chosen category and 0 marks the outsider; the click
            ' handler treats 0 as the right answer.
            If aIndex = aCorrectIndex Then
                aSprite.m_ID = 1 'correct
            Else
                aSprite.m_ID = 0 'incorrect
            End If
            m_Images.Add(aSprite)

            nX += aWidth + aPadding
            aRow += 1

            ' After aPerRow cells, the position drops one row height and returns to the centred
            ' start X.
            If aRow = aPerRow Then
                aRow = 0
                nY += aHeight
                nX = CInt(Me.ClientRectangle.Width * 0.5 - aRowWidth * 0.5)
            End If
        Next

        ShuffleSpriteListPos(m_Images)

        'load sound
        m_CorrectSnd.OpenMedia(m_CorrectSounds(m_Rnd.Next(0, m_CorrectSounds.Count)))

        Me.Refresh()
    End Sub

    Private Sub TeddyRemoveWrong_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        For Each aSprite In m_Images
            ' Stops at the first picture under the pointer.
            If aSprite.IsUnder(e.X, e.Y, False) = True Then
                Me.Cursor = Cursors.Hand
                Return
            End If
        Next
    End Sub

    Private Sub TeddyRemoveWrong_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        For Each aSprite In m_Images
            If aSprite.IsUnder(e.X, e.Y, False) = True Then
                ' m_ID 0 is the outsider, so clicking it is the correct move.
                If aSprite.m_ID = 0 Then
                    m_CorrectSnd.PlayMedia(False, False)
                    m_CorrectImg = aSprite
                    ' Tag holds the animation step: 0 picks a direction, 1 moves the picture on
                    ' each 25 ms tick, and 2 ends the round.
                    AnimTimer.Tag = 0
                    AnimTimer.Interval = 25
                    AnimTimer.Start()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                Return
            End If
        Next
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        Select Case AnimTimer.Tag
            Case 0 : 'move up/down after click
                ' A picture whose top is above mid-height leaves upwards and one below leaves
                ' downwards, so it exits through the edge of the half it sits in.
                If m_CorrectImg.m_Rect.Y < Me.ClientRectangle.Height * 0.5 Then
                    m_CorrectImg.m_YMov = -500
                Else
                    m_CorrectImg.m_YMov = 500
                End If
                AnimTimer.Tag = 1
            Case 1 'animate
                m_CorrectImg.Update()
                m_CorrectImg.Invalidate()
                ' The state advances only once the picture is wholly past the top or bottom edge.
                If m_CorrectImg.m_Rect.Top > Me.ClientRectangle.Height Or m_CorrectImg.m_Rect.Bottom < 0 Then
                    AnimTimer.Tag = 2
                End If
            Case 2
                AnimTimer.Stop()
                ' Starting NewGameTimer hands the move to the next round over to that timer.
                NewGameTimer.Start()
        End Select

    End Sub

    ''' <summary>
    ''' Drawing order sets the layering: background first, then the pictures, then the shared frame
    ''' and buttons on top.
    ''' </summary>
    Private Sub TeddyRemoveWrong_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        m_Background.Draw(e.Graphics, False)

        For Each aSprite In m_Images
            aSprite.Draw(e.Graphics, False)
        Next

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
    End Sub

End Class
