Public Class StartForm

  ''' <summary>
  ''' This Load handler runs the whole session, because every menu and game below is modal. The form
  ''' closes itself once the main menu returns a negative id.
  ''' </summary>
  Private Sub StartForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = My.Resources.icon

        ' Maximizing must happen before the scale factors below, because they are read from the
        ' client size.
        Me.WindowState = FormWindowState.Maximized
        Me.CenterToScreen()
        ' Under Mono a maximized form keeps its designer size until shown; the screen's is taken here.
        Me.Bounds = Screen.PrimaryScreen.Bounds

        If Language.CheckDataPath() = False Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Return
        End If

        'set common parameters
        Me.Text = Language.g_Title

        'how much a reference image is stretched or squeezed from base image size
        g_HPerc = Me.ClientRectangle.Height / g_ImgH
        ' Layout is designed for 1600x900. On a 1920x1080 client both factors are 1.2; on 1366x768
        ' they are about 0.854 and 0.853, so width and height can scale slightly differently.
        g_WPerc = Me.ClientRectangle.Width / g_ImgW

        ' Cancel on the splash ends the program before any profile is loaded.
        If SplashForm.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))
            Return
        End If
        SplashForm.Dispose()

        'load last opened profile
        Dim lLastName As String = g_Profile.LoadLast()
        ' The profile file is the name returned by LoadLast plus ".pro", under the profile folder.
        g_Profile.Load(Language.g_ProfilePath & lLastName & ".pro")

        'show main menu
        Dim lMenuId As Integer
        Do
            MainMenuForm.ShowDialog(Me)
            lMenuId = MainMenuForm.m_MenuId
            ' Disposing discards the default form instance, so the next pass builds a fresh menu.
            ' m_MenuId is read before the dispose for that reason.
            MainMenuForm.Dispose()

            If lMenuId < 0 Then Exit Do

            'show sub menu
            Dim lGameId As Integer
            Do
                MenuForm.m_MenuId = lMenuId
                MenuForm.ShowDialog(Me)
                lGameId = MenuForm.m_GameId
                ' Same pattern as the main menu: read m_GameId first, then dispose so the next
                ' pass starts clean.
                MenuForm.Dispose()

                ' A negative game id goes back to the main menu instead of starting a game.
                If lGameId < 0 Then Exit Do

                'start selected game
                StartGame(lGameId)
            Loop
        Loop

        ' Closing is left to the message loop: a form closed inside its own Load ends Application.Run
        ' in an error under Mono.
        Me.BeginInvoke(New MethodInvoker(AddressOf Me.Close))

    End Sub

    ''' <summary>
    ''' Maps a menu game id to a game form. An id not listed leaves lGame as Nothing, and nothing
    ''' opens. m_ThemeIndex refers to each game's own theme list, so the same label can carry
    ''' different numbers.
    ''' </summary>
    Private Sub StartGame(ByVal aGameId As Integer)
        Dim lGame As GameBaseForm = Nothing

        Select Case aGameId
            Case 0 'wild
                lGame = New TeddySort
                lGame.m_ThemeIndex = 2
            Case 1 'cowboy
                lGame = New TeddySort
                lGame.m_ThemeIndex = 0
            Case 2 'snowman
                lGame = New TeddySort
                lGame.m_ThemeIndex = 1
            Case 3 'cowboy
                lGame = New TeddyDesigner
                lGame.m_ThemeIndex = 0
            Case 4 'snowman
                lGame = New TeddyDesigner
                lGame.m_ThemeIndex = 2
            Case 5 'soldier
                lGame = New TeddyDesigner
                lGame.m_ThemeIndex = 3
            Case 6 'indian
                lGame = New TeddyDesigner
                lGame.m_ThemeIndex = 1
            Case 7 'teddy dress
                lGame = New TeddyDress
            Case 8 'train
                lGame = New TeddyTrain
            Case 9 ' BeginImagePuzzle
                lGame = New HalfImage
            Case 10 ' MatchImage
                lGame = New MatchImage
            Case 11 ' Remove The Wrong Image
                lGame = New RemoveWrong
            Case 12 ' MakeSameImage
                lGame = New MakeSameImage
            Case 13 ' Who is there
                lGame = New WhoIsThere
                lGame.m_GameType = 1
            Case 14 ' Scratch
                lGame = New Scratch
            Case 15 ' Paint & more
                lGame = New PaintAndMore
            Case 16 ' Image Part Puzzle
                lGame = New ImagePartPuzzle
            Case 17 ' Memory with numbers
                lGame = New Memory
                lGame.m_GameType = 0
            Case 18 ' Type A Number
                lGame = New TypeANumber
            Case 19 ' how many
                lGame = New HowMany
            Case 20 ' CountAndShow
                lGame = New CountAndShow
            Case 21 ' NumberRacing
                lGame = New NumberRacing
            Case 22 ' CountAndPaint
                lGame = New CountAndPaint
            Case 23 ' ConnectTheDots
                lGame = New ConnectTheDots
            Case 24 ' IcelandCount
                lGame = New IcelandCount
            Case 25 ' CountWithImages
                lGame = New CountWithImages

            Case 26 ' Number Worm
                lGame = New NumberWorm

                'LETTERS
            Case 27 ' Alphabet
                lGame = New Alphabet
            Case 28 ' LetterTrain
                lGame = New LetterTrain
            Case 29 ' TreePuzzle
                lGame = New TreePuzzle
            Case 30 ' FlashcardsWithLetters
                lGame = New FlashcardsWithLetters
            Case 31 ' DottedLetter
                lGame = New DottedLetter
            Case 32 ' LetterMaze
                lGame = New LetterMaze
            Case 33 ' OneLetterMissing
                lGame = New OneLetterMissing
            Case 34 ' LetterToImage
                lGame = New LetterToImage
            Case 35 ' HiddenLetter
                lGame = New HiddenLetter
            Case 36 ' Memory with letters
                lGame = New Memory
                lGame.m_GameType = 1
            Case 37 ' SelectWordToImage
                lGame = New SelectWordToImage
            Case 38 ' SortWords
                lGame = New SortWords
            Case 39 ' CrossWords
                lGame = New CrosswordGame
            Case 40 ' HangBird
                lGame = New HangBird
            Case 41 ' SelectLetterToImage
                lGame = New SelectLetterToImage
            Case 42 ' WhoIsThere
                lGame = New WhoIsThere
                lGame.m_GameType = 0
            Case 43 ' WordSearch
                lGame = New WordSearch
            Case 44 ' SelectImageToWord
                lGame = New SelectImageToWord
        End Select

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' after it returns.
        If lGame IsNot Nothing Then
            lGame.ShowDialog(Me)
            lGame.Dispose()
        End If

    End Sub

End Class
