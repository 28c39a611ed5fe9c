''' <summary>
''' Runs a word game in which a picture sits above its word, drawn as dotted outlines, and the
''' player reveals the letters in order by typing them or by clicking one of five bubbles that hold
''' the next letter among random decoys. Load reads the word list and builds the form, then NewGame
''' takes the next word and builds solid and dotted sprites for each letter in two parallel lists.
''' m_LetterIndex is shared by painting, key checks and bubble filling: every letter at or before it
''' is drawn solid. After the last letter, AnimTimer plays the word's speech and sound in turn and
''' then starts NewGameTimer, and mouse clicks are ignored while it runs.
''' </summary>
Public Class DottedLetter
    Inherits GameBaseForm

    Private m_WordData As WordDataClass
    Private m_Image As New SpriteClass
    ''' <summary>
    ''' Solid letters and their dotted twins share an index, so item i of each list is the same
    ''' letter of the word.
    ''' </summary>
    Private m_NormalLetters As New List(Of SpriteClass)
    Private m_DottedLetters As New List(Of SpriteClass)
    Private m_HelpLetters As New List(Of SpriteClass)
    Private m_LetterSpeech As New MMedia
    Private m_BgColor As Color = Color.LightBlue
    ''' <summary>
    ''' Index of the last revealed letter, where -1 means none are revealed yet; the letter to guess
    ''' next is always at m_LetterIndex + 1.
    ''' </summary>
    Private m_LetterIndex As Integer = -1

    Public Sub New()
        InitializeComponent()

        Me.m_GameBaseName = "letters"
        Me.m_GameName = "dottedletter"
    End Sub

    ''' <summary>
    ''' The order matters: SetupForm creates the help bubbles that NewGame then fills, and the
    ''' letter path is set before any graphics load.
    ''' </summary>
    Private Sub DottedLetter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Load words list
        Call LoadLevelWordList(True)
        'Set font type
        Call CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()))
        'Load gfx
        Call LoadGfx()
        'Setup form
        Call SetupForm()
        'Start game
        Call NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Background.Load(AppPath() & "gfx\dottedletter\background.png", g_WPerc, g_HPerc, Me)
        'Mascot
        Call LoadMascotAnim("speecha")
    End Sub

    ''' <summary>
    ''' The timer is stopped first so that a late tick cannot play media that is being cleaned up.
    ''' </summary>
    Private Sub DottedLetter_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        'Stop animation
        AnimTimer.Stop()
        Call m_Image.CleanUp()
        Call CleanUpSpriteList(m_NormalLetters)
        Call CleanUpSpriteList(m_DottedLetters)
        Call CleanUpSpriteList(m_HelpLetters)
        Call m_LetterSpeech.CloseMedia()
    End Sub

    Private Sub SetupForm()
        'Setup common interface
        SetupCommonInterface(Me, False)
        'Enable extras
        Call ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, True)
        Call ToogleCommonExtras(False, g_Profile.m_Mascot(GetMixID))

        'set sizes
        m_Background.SetRect(ClientRectangle)

        'Setup help letters
        Call SetupHelpLetters(5)
    End Sub

    ''' <summary>
    ''' Sizes the mascot to 22% of the form height and places its top at 75% of the height, 50
    ''' scaled pixels in from the right edge.
    ''' </summary>
    Public Overrides Sub SetupMascot()
        Call m_Mascot.SetHeight(ClientRectangle.Height * 0.22, True)
        m_Mascot.m_Rect.Y = ClientRectangle.Height * 0.75
        m_Mascot.m_Rect.X = ClientRectangle.Width - m_Mascot.m_Rect.Width - 50 * g_WPerc
    End Sub

    ''' <summary>
    ''' Lays the bubbles out in one centred row near the bottom; for example, with 5 bubbles on an
    ''' 800x600 area the size is 72 and the margin 14, so the row is 416 wide and starts at x = 400
    ''' - 180 - 28 = 192.
    ''' </summary>
    Private Sub SetupHelpLetters(ByVal aNumHelpLetters As Integer)
        Dim tempRect As Rectangle
        Dim tempSize As Integer = ClientRectangle.Height * 0.12
        Dim tempMargin As Integer = tempSize * 0.2
        Dim tempX As Integer = (ClientRectangle.Width * 0.5) - (aNumHelpLetters * tempSize * 0.5) - ((aNumHelpLetters - 1) * tempMargin * 0.5)
        Dim tempY As Integer = ClientRectangle.Height - tempSize - (10 * g_HPerc)
        Dim tempSprite As SpriteClass

        For i As Integer = 0 To aNumHelpLetters - 1
            'sprite
            tempSprite = New SpriteClass
            tempRect = New Rectangle(tempX, tempY, tempSize, tempSize)
            tempSprite.Load(AppPath() & "gfx\onelettermissing\bubble.png", g_WPerc, g_HPerc, Me)
            tempSprite.SetRect(tempRect)
            ' The text set here is only a placeholder until SetHelpLetters fills the bubbles for
            ' the current word.
            tempSprite.SetText("@", tempRect, Me)
            tempSprite.SetTextColor(Color.FromArgb(66, 185, 126))

            Call m_HelpLetters.Add(tempSprite)

            'next x
            tempX += tempSize + tempMargin
        Next
    End Sub

    Public Overrides Sub NewGame()
        'Reset value
        AnimTimer.Tag = 0
        AnimTimer.Interval = 500

        'add current level word list
        m_WordData = m_WordList.NextWord

        'first letter
        m_LetterIndex = -1

        'Image
        Call m_Image.CleanUp()
        m_Image.Load(AppPath() & "gfx\images\" & m_WordData.imageStr, g_WPerc, g_HPerc, Me)
        Call m_Image.SetHeight(ClientRectangle.Height * 0.4, True)
        m_Image.LoadSpeech(g_SpeechPath & m_WordData.speech)
        m_Image.LoadSound(AppPath() & "sfx\images\" & m_WordData.sfx)
        ' The picture is centred horizontally first and then set 12% of the height from the top;
        ' AddLetters places the word right under its bottom edge.
        Call m_Image.CenterRectX(ClientRectangle)
        Call m_Image.SetPos(m_Image.m_Rect.X, ClientRectangle.Height * 0.12)

        'Add letter
        Call AddLetters()

        'Set help letters
        Call SetHelpLetters()

        'draw
        Call Refresh()
    End Sub

    ''' <summary>
    ''' Builds a solid sprite (white fill, thin black stroke) and a dotted sprite (transparent fill,
    ''' dotted black stroke) for each letter, both at one size, then sets them side by side under
    ''' the picture.
    ''' </summary>
    Private Sub AddLetters()
        'Collection letters normal list
        Call CleanUpSpriteList(m_NormalLetters)
        'Collection letters dotted list
        Call CleanUpSpriteList(m_DottedLetters)

        Dim tempGraphics As Graphics = Me.CreateGraphics
        Dim tempR As New Rectangle
        Dim tempPen As Pen = New Pen(Color.Black, 4)
        tempPen.DashStyle = Drawing2D.DashStyle.Dot
        Dim tempFontSize As Integer = 144
        Dim tempWordSprite As New SpriteClass
        Dim tempSprite As SpriteClass
        Dim tempDSprite As SpriteClass
        Dim tempLetterStr As String

        tempWordSprite.SetText(m_WordData.word, True)

        'Find font size
        Do
            tempWordSprite.SetTextFontSize(tempFontSize)
            tempFontSize -= 2
        Loop Until tempGraphics.MeasureString(m_WordData.word, tempWordSprite.GetTextFont).ToSize.Width <= ClientRectangle.Width * 0.7

        tempWordSprite.CleanUp()

        'Add letters
        For Each tempLetterStr In m_WordData.word
            'Add normal
            tempSprite = New SpriteClass
            tempDSprite = New SpriteClass
            ' When the profile asks for capitals, the letter is uppercased before it is stored, so
            ' m_Text, the check in CheckKeyPress and the bubbles all see that case.
            If g_Profile.m_Capital(GetMixID) = 1 Then
                tempLetterStr = tempLetterStr.ToUpper
            End If
            tempSprite.SetText(tempLetterStr, True)
            tempDSprite.SetText(tempLetterStr, True)
            tempSprite.SetTextFontSize(tempFontSize)
            tempDSprite.SetTextFontSize(tempFontSize)
            tempR.Size = tempGraphics.MeasureString(tempLetterStr, tempSprite.GetTextFont).ToSize
            tempSprite.m_TextRect = tempR
            tempDSprite.m_TextRect = tempR
            tempSprite.SetTextColor(Color.White)
            tempDSprite.SetTextColor(Color.Transparent)
            tempSprite.SetTextStroke(New Pen(Color.Black, 2))
            tempDSprite.SetTextStroke(tempPen)

            m_NormalLetters.Add(tempSprite)
            m_DottedLetters.Add(tempDSprite)
        Next
        Call tempGraphics.Dispose()

        'Set position
        Dim tempTotalLetterWidth As Integer = 0
        Dim tempLetterX As Integer
        Dim tempLetterY As Integer
        For Each tempSprite In m_NormalLetters
            tempTotalLetterWidth += tempSprite.m_TextRect.Width
        Next
        ' Centres the row under the picture; with letter widths 60, 50 and 70 and the picture's
        ' middle at 400, the row starts at 400 - 90 = 310.
        tempLetterX = m_Image.GetMiddleX - (tempTotalLetterWidth * 0.5)
        tempLetterY = m_Image.m_Rect.Bottom
        For i As Integer = 0 To m_NormalLetters.Count - 1
            'Normal
            tempSprite = m_NormalLetters(i)
            tempSprite.SetTextPos(tempLetterX, tempLetterY)
            'Dotted
            tempSprite = m_DottedLetters(i)
            tempSprite.SetTextPos(tempLetterX, tempLetterY)

            'next
            tempLetterX += tempSprite.m_TextRect.Width
        Next
    End Sub

    ''' <summary>
    ''' Reveals the target letter, refills the bubbles for the one after it and speaks the revealed
    ''' letter; it returns False once the revealed letter is the word's last.
    ''' </summary>
    Private Function NextLetter() As Boolean
        m_LetterIndex += 1
        Call SetHelpLetters()

        Call Refresh()

        Call m_LetterSpeech.OpenMedia(g_SpeechLetterPath & m_WordData.letterSound(m_LetterIndex) & ".wav")
        ' Setting the interval to the letter's audio length means that, after the last letter, the
        ' first AnimTimer tick waits until this sound has finished.
        AnimTimer.Interval = m_LetterSpeech.Length
        Call m_LetterSpeech.PlayMedia(False, False)

        If m_LetterIndex >= m_NormalLetters.Count - 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fills every bubble with a random letter that differs from the next target, puts the target
    ''' into one random bubble and shuffles their positions; the decoys may repeat one another.
    ''' </summary>
    Private Sub SetHelpLetters()
        Dim tempLetterStr As String
        Dim tempTargetStr As String
        Dim tempHSprite As SpriteClass
        Dim tempRndIndex As Integer

        'target letter
        If m_LetterIndex + 1 >= m_NormalLetters.Count Then Exit Sub
        tempTargetStr = m_NormalLetters(m_LetterIndex + 1).m_Text

        'Add random letters to help letters
        For Each tempHSprite In m_HelpLetters
            ' Redraws until the pick differs from the target, so g_Alfabet must hold at least one
            ' other letter.
            Do
                tempLetterStr = g_Alfabet(m_Rnd.Next(0, g_Alfabet.Count))
            Loop While tempLetterStr = tempTargetStr

            tempHSprite.SetText(tempLetterStr, True)
        Next
        'Add target letter
        tempRndIndex = m_Rnd.Next(0, m_HelpLetters.Count)
        'Set TEXT
        tempHSprite = m_HelpLetters(tempRndIndex)
        tempHSprite.SetText(tempTargetStr, True)
        'shuffle POS
        Call ShuffleSpriteListPos(m_HelpLetters)

        'Add capital letters
        For Each tempHSprite In m_HelpLetters
            If g_Profile.m_Capital(GetMixID) = 1 Then
                tempHSprite.SetText(tempHSprite.m_Text.ToUpper, True)
            Else
                tempHSprite.SetText(tempHSprite.m_Text.ToLower, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The main frame and the save button are hidden for either value of isVisible.
    ''' </summary>
    Private Sub ToogleInterface(ByVal isVisible As Boolean)
        'common interface
        ToogleCommonInterface(isVisible)

        'Main frame
        Me.m_MainFrame.m_bVisible = False

        'save btn
        Me.m_SaveBtn.m_bVisible = False

        'help letters
        For Each tempSprite As SpriteClass In m_HelpLetters
            tempSprite.m_bVisible = isVisible
        Next

        'background
        m_Background.m_bVisible = isVisible

        'Draw
        Refresh()
    End Sub

    Private Sub DottedLetter_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Clicks are ignored while the end-of-word sequence plays.
        If AnimTimer.Enabled Then Exit Sub

        If m_PrintBtn.IsUnder(e.X, e.Y, False) Then
            'Hide interface
            Call ToogleInterface(False)

            'Print screen
            Call PrintForm()

            'Show interface
            Call ToogleInterface(True)
        ElseIf m_Image.IsUnder(e.X, e.Y, False) Then
            m_Image.PlaySpeech()
        Else
            Dim i As Integer

            'Letters
            For i = 0 To m_NormalLetters.Count - 1
                Dim tempSprite As SpriteClass = m_NormalLetters(i)
                If tempSprite.IsTextUnder(e.X, e.Y, False) Then
                    Call m_LetterSpeech.OpenMedia(g_SpeechLetterPath & m_WordData.letterSound(i) & ".wav")
                    Call m_LetterSpeech.PlayMedia(False, False)
                End If
            Next

            'Check keypress
            For Each tempSprite As SpriteClass In m_HelpLetters
                If tempSprite.IsTextUnder(e.X, e.Y, False) Then
                    Call CheckKeyPress(tempSprite.m_Text)
                    Exit For
                End If
            Next

        End If
    End Sub

    Private Sub DottedLetter_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        If m_Image.IsUnder(e.X, e.Y, False) Then
            Cursor = Cursors.Hand
        Else
            For Each tempSprite As SpriteClass In m_NormalLetters
                If tempSprite.IsTextUnder(e.X, e.Y, False) Then
                    Cursor = Cursors.Hand
                    Exit For
                End If
            Next

            For Each tempSprite As SpriteClass In m_HelpLetters
                If tempSprite.IsTextUnder(e.X, e.Y, False) Then
                    Cursor = Cursors.Hand
                    Exit For
                End If
            Next
        End If
    End Sub

    Private Sub DottedLetter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Call CheckKeyPress(e.KeyChar)
    End Sub

    Private Sub CheckKeyPress(ByVal aKeyStr As String)
        If m_LetterIndex + 1 >= m_NormalLetters.Count Then Exit Sub

        ' The match ignores case, so typing "a" counts for a letter shown as "A".
        If aKeyStr.ToLower = m_NormalLetters(m_LetterIndex + 1).m_Text.ToLower Then
            'Next letter
            If Not NextLetter() Then Call AnimTimer.Start()
        Else
            Call m_WrongSnd.PlayMedia(False, False)
        End If
    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick
        ' Each step plays one clip and sets the next interval to that clip's length plus 500 ms,
        ' so the clips run one after another with a short gap: speech, then sound, then a stop.
        Select Case AnimTimer.Tag
            'animTimer.Tag = 0; speech
            Case 0
                AnimTimer.Interval = m_Image.SpeechLen + 500
                AnimTimer.Tag = 1
                m_Image.PlaySpeech()
                m_Image.m_ID = 0
                'animTimer.Tag = 1; sound
            Case 1
                AnimTimer.Interval = m_Image.SoundLen + 500
                AnimTimer.Tag = 2
                m_Image.PlaySound()
                'animTimer.Tag = 2; stop
            Case 2
                AnimTimer.Stop()
                NewGameTimer.Start()
        End Select
    End Sub

    Private Sub DottedLetter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim i As Integer
        Dim tempSprite As SpriteClass

        'Antialiasing
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        'Background
        Call m_Background.Draw(e.Graphics, False)

        'Draw main frame 
        DrawCommonMainFrame(e.Graphics)

        'common buttons
        DrawCommonButtons(e.Graphics)

        'Image
        Call m_Image.Draw(e.Graphics, False)
        Call m_Image.DrawString(e.Graphics, False)

        'Letters
        For i = 0 To m_NormalLetters.Count - 1
            ' Letters after m_LetterIndex are still hidden and are drawn from the dotted list; the
            ' rest are drawn solid.
            If m_LetterIndex < i Then
                tempSprite = m_DottedLetters(i)
            Else
                tempSprite = m_NormalLetters(i)
            End If
            Call tempSprite.DrawString(e.Graphics, False)
        Next

        'Help letters
        For Each tempSprite In m_HelpLetters
            ' The bubble visibility flag set by ToogleInterface is checked here so that the
            ' bubbles stay out of printed pages.
            If tempSprite.m_bVisible Then
                Call tempSprite.Draw(e.Graphics, True)
                Call tempSprite.DrawString(e.Graphics, True)
            End If
        Next
    End Sub

End Class
