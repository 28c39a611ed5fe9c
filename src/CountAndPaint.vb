' Runs a count-and-paint round. NewGame calls NextTheme, loads every PNG of m_ThemeName from
' m_ThemePath into one picture sprite, and poses a sum whose answer is clicked on the interface
' number buttons. SetupForm must run before NewGame because it fixes m_ImageRect and m_MathRect,
' which LoadImage and NewNumber use to place their sprites. A correct click speaks the number,
' fills in the blank and starts AnimTimer. One second later the picture advances one frame, and
' either a new sum is posed or, on the last frame, the numbers are hidden and NewGameTimer starts
' with Tag 1.
Imports System.Drawing.Drawing2D

Partial Public Class CountAndPaint
    Inherits GameBaseForm

    ''' <summary>
    ''' Picture whose frames are revealed one at a time, one per correct answer.
    ''' </summary>
    Private m_Image As SpriteClass = New SpriteClass
    Private m_Frame As SpriteClass = New SpriteClass
    Private m_NumImg As SpriteClass = New SpriteClass

    Private m_LeftNum As Integer = 0
    Private m_RightNum As Integer = 0
    ''' <summary>
    ''' Answer of the current sum; it is compared with the m_ID of the clicked number button.
    ''' </summary>
    Private m_AnsNum As Integer = 0
    Private m_FactorStr As String = "+"

    ''' <summary>
    ''' Set in SetupForm. LoadImage fits the picture into m_ImageRect, and NewNumber places the sum
    ''' and the numeral image in m_MathRect.
    ''' </summary>
    Private m_ImageRect As Rectangle = New Rectangle
    Private m_MathRect As Rectangle = New Rectangle

    Private m_MathSprite As SpriteClass = New SpriteClass

    '-----------------------------------------------------------------------------
    ' Standard Function
    '-----------------------------------------------------------------------------
    Public Sub New()
        m_GameBaseName = "numbers"
        m_GameName = "countandpaint"
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub CountAndPaint_Load(sender As Object, e As EventArgs) Handles Me.Load
        LoadGfx()
        SetupForm()
        NewGame()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub LoadGfx()
        ' Next(0, 6) picks one of numbermix0 to numbermix5, because the upper bound is exclusive.
        m_Background.Load(AppPath() + "gfx\backgrounds\numbermix" & m_Rnd.Next(0, 6) & ".png", g_WPerc, g_HPerc, Me)
        m_Frame.Load(AppPath() + "gfx\countandpaint\frame.png", g_WPerc, g_HPerc, Me)

        LoadInterfaceNumbers()
        For Each aNum As SpriteClass In m_InterfaceNumbers
            ' Each button speaks its own ID, so button 7 plays numbers\7.wav.
            aNum.LoadSpeech(g_SpeechPath + "numbers\" + CStr(aNum.m_ID) + ".wav")
        Next

        LoadMascotAnim("speecha")
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub CountAndPaint_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        m_Image.CleanUp()
        m_Frame.CleanUp()
        m_NumImg.CleanUp()
        m_MathSprite.CleanUp()
    End Sub

    '-----------------------------------------------------------------------------
    Public Overrides Sub SetupMascot()
        ' The mascot is 22% of the client height, with its top at 75% of the height and its right
        ' edge 50 * g_WPerc from the right side.
        m_Mascot.SetHeight(Me.ClientRectangle.Height * 0.22, True)
        m_Mascot.m_Rect.Y = Me.ClientRectangle.Height * 0.75
        m_Mascot.m_Rect.X = Me.ClientRectangle.Width - m_Mascot.m_Rect.Width - 50 * g_WPerc
    End Sub

    '-----------------------------------------------------------------------------
    Public Overrides Sub NewGame()
        NextTheme()
        LoadImage()
        NewNumber()
        ToogleInterfaceNumbers(True)
        Me.Refresh()
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub LoadImage()
        m_Image.CleanUp()

        Dim aDirInfo As New System.IO.DirectoryInfo(m_ThemePath)
        Dim aFileList() As System.IO.FileInfo = aDirInfo.GetFiles(m_ThemeName + "*.png")
        ' Ordinal, case-insensitive name order sets the frame order. "pic10.png" sorts before
        ' "pic2.png", so unpadded numbers would not run in numeric order.
        Array.Sort(aFileList, Function(a, b) StringComparer.OrdinalIgnoreCase.Compare(a.Name, b.Name))
        For Each aFile As System.IO.FileInfo In aFileList
            m_Image.Load(aFile.FullName, g_WPerc, g_HPerc, Me)
        Next

        m_Image.PlaceInRect(m_ImageRect, 0, True)
        m_Image.SetBorder(Color.Green, 3)

        ' The frame is sized from the picture after placement, 15% wider and 35% taller, and
        ' centred on it.
        m_Frame.SetDim(m_Image.m_Rect.Width * 1.15, m_Image.m_Rect.Height * 1.35)
        m_Frame.CenterRect(m_Image.m_Rect)
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub NewNumber()
        m_FactorStr = "+"

        Dim aMathStr As String = ""

        Dim aMaxNum As Integer = 9
        ' Above level 1, half of the sums are subtractions. Next(0, 2) gives 0 or 1, and 1
        ' converts to True.
        If (g_Profile.m_Level(GetMixID()) > 1) Then
            If (m_Rnd.Next(0, 2)) Then
                m_FactorStr = "-"
            End If
        End If

        Do
            ' Operands run from 1 to 8, and the loop retries until the answer is also 1 to 8. So
            ' 5+3=8 is kept, while 5+4=9 and 3-3=0 are drawn again.
            m_LeftNum = m_Rnd.Next(1, 9)
            m_RightNum = m_Rnd.Next(1, 9)
            m_AnsNum = m_LeftNum + m_RightNum

            If (m_FactorStr = "-") Then
                m_AnsNum = m_LeftNum - m_RightNum
            End If
        Loop While (m_AnsNum <= 0 Or m_AnsNum >= aMaxNum)

        ' Builds, for example, "5+3=_", where the underscore is the blank that a correct click
        ' fills in.
        aMathStr = m_LeftNum.ToString
        aMathStr += m_FactorStr
        aMathStr += m_RightNum.ToString
        aMathStr += "="
        aMathStr += "_"

        m_MathSprite.CleanUp()
        ' A fresh sprite is made for each sum, set to m_MathRect, with white text and a 2-pixel
        ' black stroke.
        m_MathSprite = New SpriteClass
        m_MathSprite.SetRect(m_MathRect)
        m_MathSprite.SetTextFontSize(80 * g_HPerc)
        m_MathSprite.SetText(aMathStr, True)
        m_MathSprite.SetTextColor(Color.White)
        m_MathSprite.SetTextStroke(New Pen(Color.Black, 2))
        m_MathSprite.m_bVisible = True
        m_MathSprite.m_bTextVisible = True

        m_NumImg.CleanUp()
        ' Numeral image for the answer, for example gfx\countandpaint\8.png, which Paint shows
        ' instead of the sum at level 0.
        m_NumImg.Load(AppPath() + "gfx\countandpaint\" + m_AnsNum.ToString + ".png", g_WPerc, g_HPerc, Me)
        m_NumImg.CenterRect(m_MathRect)
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub ToogleInterfaceNumbers(ByVal anIsOn As Boolean)
        m_MathSprite.m_bVisible = anIsOn
        m_MathSprite.m_bTextVisible = anIsOn

        For Each aItem As SpriteClass In m_InterfaceNumbers
            aItem.m_bVisible = anIsOn
        Next
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub CountAndPaint_MouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        For Each aNum As SpriteClass In m_InterfaceNumbers
            If (aNum.IsUnder(e.X, e.Y, False)) Then
                ' The loop does not stop at a match, so every button under the cursor is judged.
                If (aNum.m_ID = m_AnsNum) Then
                    aNum.PlaySpeech()
                    ' Replace fills in the blank, turning "5+3=_" into "5+3=8", and the refresh
                    ' shows it during the one-second wait.
                    m_MathSprite.SetText(m_MathSprite.m_Text.Replace("_", aNum.m_ID.ToString), True)
                    Me.Refresh()
                    AnimTimer.Interval = 1000
                    AnimTimer.Tag = 0
                    AnimTimer.Start()
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
            End If
        Next
    End Sub

    Private Sub AnimTimer_Tick(sender As Object, e As EventArgs) Handles AnimTimer.Tick
        ' Stopped first so the tick runs only once. The picture steps forward one frame per
        ' correct answer.
        AnimTimer.Stop()
        m_Image.NextFrame(False, True)

        ' On the last frame, the sum and the buttons are hidden and NewGameTimer takes over with
        ' Tag 1.
        If (m_Image.IsLastFrame()) Then
            ToogleInterfaceNumbers(False)
            NewGameTimer.Tag = 1
            NewGameTimer.Start()
        Else
            ' Otherwise the correct sound plays and a new sum is posed for the next frame.
            m_CorrectSnd.PlayMedia(False, False)
            NewNumber()
        End If

        Me.Refresh()
    End Sub

    Private Sub CountAndPaint_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ' Anti-aliasing smooths the stroked text of the sum.
        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        m_Background.Draw(e.Graphics, False)
        m_Image.Draw(e.Graphics, False)
        m_Frame.Draw(e.Graphics, False)
        ' Level 0 shows only the answer's numeral image, while higher levels show the written sum.
        If (g_Profile.m_Level(GetMixID()) > 0) Then
            m_MathSprite.Draw(e.Graphics, False)
            m_MathSprite.DrawString(e.Graphics, False)
        Else
            m_NumImg.Draw(e.Graphics, False)
        End If

        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)
    End Sub

    '-----------------------------------------------------------------------------
    Private Sub SetupForm()
        ' No main frame: the base took gfx\countandpaint\frame.png as it, and that frame belongs
        ' round the picture only.
        SetupCommonInterface(Me, False)
        ' Visibility of the stop and next buttons follows the profile settings for this game mix.
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)
        ' No stars: a finished picture ends with the mascot reward (NewGameTimer Tag 1).
        ToogleCommonExtras(False, g_Profile.m_Mascot(GetMixID))
        ' The background is stretched over the whole client area.
        m_Background.SetRect(Me.ClientRectangle)

        ' The picture fits in half the width and 48% of the height from (10%, 15%). Its frame
        ' (15% wider, 35% taller) then spans x 6% to 64% and y 6.6% to 71.4% at most, clear of
        ' the stop button and of the numbers row at 80%.
        m_ImageRect = New Rectangle(Me.ClientRectangle.Width * 0.1, Me.ClientRectangle.Height * 0.15, _
                                    Me.ClientRectangle.Width * 0.5, Me.ClientRectangle.Height * 0.48)
        ' The sum sits right of the frame, up to the side band: (1040, 180, 420, 315) at 1600x900.
        m_MathRect.X = m_ImageRect.Right + Me.ClientRectangle.Width * 0.05
        m_MathRect.Y = Me.ClientRectangle.Height * 0.2
        m_MathRect.Width = Me.ClientRectangle.Width - m_MathRect.X - m_ISideWidth
        m_MathRect.Height = Me.ClientRectangle.Height * 0.35
    End Sub

End Class
