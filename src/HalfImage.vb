Public Class HalfImage
    Inherits GameBaseForm

    Private m_ImgFrame As New SpriteClass

    Private m_Panda As New SpriteClass
    Private m_TopImages As New List(Of SpriteClass)
    Private m_LowImages As New List(Of SpriteClass)

    Private m_TopPosList As New List(Of Rectangle)
    Private m_LowPosList As New List(Of Rectangle)

    Private m_PickSnd As New MMedia

    Private m_NumImages As Integer = 4
    Private m_NumCorrect As Integer = 1

    Private m_BgColor As Color = Color.WhiteSmoke

    Private m_Grabbed As SpriteClass = Nothing

    Public Sub New()

        m_GameBaseName = "puzzle"
        m_GameName = "halfimage"

    End Sub

    Private Sub HalfImage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Load words from file
        LoadLevelWordList(True)

        'Set international spelling
        CommonLangList.SetLetterPath(g_Profile.m_Capital(GetMixID()))

        LoadGfx()
        LoadSfx()

        SetupForm()

        ' NewGame pulls words from the list, so the word list must be loaded first.
        NewGame()

    End Sub

    Private Sub LoadGfx()

        m_Background.Load(AppPath() & "gfx\halfimage\background.png", g_WPerc, g_HPerc, Me)

        m_ImgFrame.Load(AppPath() & "gfx\halfimage\imgframe.png", g_WPerc, g_HPerc, Me)

        For i As Integer = 0 To 7
            m_Panda.Load(AppPath() & "gfx\halfimage\panda" & i.ToString & ".png", g_WPerc, g_HPerc, Me)
        Next

    End Sub

    Private Sub LoadSfx()

        m_Panda.LoadSound(AppPath() & "sfx\halfimage\panda.wav")
        m_PickSnd.OpenMedia(AppPath() & "sfx\halfimage\move.wav")

    End Sub

    Private Sub HalfImage_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        m_Grabbed = Nothing

        m_PickSnd.CloseMedia()

        m_ImgFrame.CleanUp()

        m_Panda.CleanUp()
        CleanUpSpriteList(m_TopImages)
        CleanUpSpriteList(m_LowImages)

        m_WordList.CleanUp()

    End Sub

    Private Sub SetupForm()

        'Setup things common to all puzzle games
        SetupCommonInterface(Me, True)

        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID), g_Profile.m_NextBtn(GetMixID), False, False)

        ToogleCommonExtras(g_Profile.m_Star(GetMixID), False)

        m_Background.SetRect(Me.ClientRectangle)

        ' This uses the sprite's size, so it depends on LoadGfx having already run.
        m_Panda.SetPos(Me.ClientRectangle.Width - m_Panda.m_Rect.Width, Me.ClientRectangle.Height - m_Panda.m_Rect.Height)
        m_Panda.m_RestartAnim = True
        'Hide tutor if option is selected
        If g_Profile.m_Mascot(GetMixID) = 0 Then
            m_Panda.m_bVisible = False
        End If

    End Sub

    Public Overrides Sub NewGame()

        'Clean up from previous game
        CleanUpSpriteList(m_TopImages)
        CleanUpSpriteList(m_LowImages)

        'Select a number of images
        Select Case g_Profile.m_Level(GetMixID)
            Case 0
                m_NumImages = 4
            Case 1
                m_NumImages = 6
            Case 2
                m_NumImages = 8
            Case Else
                Dim aImgList() As Integer = {4, 6, 8}
                ' The upper bound of Next is exclusive, so the index is 0 to 2.
                Dim img As Integer = m_Rnd.Next(0, UBound(aImgList) + 1)
                m_NumImages = aImgList(img)
        End Select

        'Create positions for images and write them down in m_TopPosList and m_LowPosList
        CreatePositions(m_NumImages)

        'Select random images and create the two halfs of the image
        Dim c As SpriteClass
        Dim CW As WordDataClass
        ' m_NumImages counts the slots in both rows, so only half as many pictures are used. For
        ' example, 4 slots give 2 pictures.
        For i As Integer = 0 To m_NumImages * 0.5 - 1
            CW = m_WordList.NextWord()

            'Create sprites representing the top and low part of the image
            c = New SpriteClass
            Dim d As New SpriteClass

            CutOutImage(True, AppPath() & "gfx\images\" & CW.imageStr, c)
            c.LoadSpeech(g_SpeechPath & CW.word & ".wav")
            c.PlaceInRect(m_TopPosList(i), 0, True)
            c.m_DataRect = m_TopPosList(i)

            CutOutImage(False, AppPath() & "gfx\images\" & CW.imageStr, d)
            d.LoadSpeech(g_SpeechPath & CW.word & ".wav")
            d.PlaceInRect(m_LowPosList(i), 0, True)
            d.m_DataRect = m_LowPosList(i)
            ' An ID of 1 marks a lower half as not yet placed. Only these can be picked, and the
            ' game ends when none are left.
            d.m_ID = 1

            m_TopImages.Add(c)
            m_LowImages.Add(d)

        Next

        'Shuffle positions for top images
        ShuffleSpriteListPos(m_TopImages)

        'Draw to buffers
        Me.Refresh()

    End Sub

    Private Sub CreatePositions(ByVal aNum As Integer)

        'Calculate a margin that is 10% of image height
        Dim im_width As Integer
        Dim im_height As Integer = ClientRectangle.Height * 0.3
        Dim margin As Integer = im_height * 0.1

        'Try to find a best setup for images
        Dim n_row As Integer = 1
        ' Width is capped so one row of m_NumImages/2 squares fits in 70% of the client width. For
        ' example, 1000x600 with 8 images gives height 180, capped to 700/4 = 175. The margin
        ' stays 18, because it was taken from the uncapped height.
        Dim im_Width_num As Integer = ClientRectangle.Width * 0.7 / (m_NumImages * 0.5)
        If im_height > im_Width_num Then im_height = im_Width_num

        im_width = im_height

        m_TopPosList.Clear()
        m_LowPosList.Clear()

        Dim RowDone As Integer = 0
        Dim xPos As Integer = 0
        Dim yPos As Integer = 0

        For n As Integer = 1 To aNum

            If n_row = 1 Then
                m_TopPosList.Add(New Rectangle(xPos, yPos, im_width, im_height))
            Else
                m_LowPosList.Add(New Rectangle(xPos, yPos, im_width, im_height))
            End If

            xPos += (im_width + margin)
            RowDone += 1

            'Check if row is finished
            If RowDone = aNum * 0.5 Then

                n_row += 1
                RowDone = 0
                yPos += (im_height)
                xPos = 0
            End If

        Next

        'Calculate the new margin between pics
        Dim TotWidth As Integer = (m_NumImages * 0.5 * im_width) + ((margin * (m_NumImages * 0.5)) - margin)
        Dim TotHeight As Integer = im_height * 2
        ' Continuing the example: TotWidth = 4*175 + 18*4 - 18 = 754, so xStart = 123 and yStart =
        ' (600-350)*0.1 = 25.
        Dim xStart As Integer = (ClientRectangle.Width - TotWidth) * 0.5
        Dim yStart As Integer = (ClientRectangle.Height - TotHeight) * 0.1
        Dim clientHeight As Integer = ClientRectangle.Height

        'Move list pos to center of control
        For a As Integer = 0 To m_TopPosList.Count - 1
            ' Only X from the loop is kept. The rows sit yStart above and below the vertical
            ' middle, so the top row is at y 100 and the lower row at y 325 in the example.
            m_TopPosList(a) = New Rectangle(m_TopPosList(a).X + xStart, clientHeight * 0.5 - im_height - yStart, im_width, im_height)
            m_LowPosList(a) = New Rectangle(m_LowPosList(a).X + xStart, clientHeight * 0.5 + yStart, im_width, im_height)
        Next

        m_ImgFrame.FitToRect(New RectangleF(0, 0, im_width, im_height))

    End Sub

    Private Sub CutOutImage(ByVal aCutLeft As Boolean, ByVal aBmpPath As String, ByRef aSprite As SpriteClass)

        'Load the origianl image
        Dim theBmp As New Bitmap(FilePath(aBmpPath))

        'Create a new bitmap with the same size
        Dim g As Graphics = Graphics.FromImage(theBmp)
        ' outBmp keeps the full source size, so each half stays at its original offset and the
        ' other side is left undrawn. Both halves of a picture then line up when placed in the
        ' same rectangle.
        Dim outBmp As New Bitmap(theBmp.Width, theBmp.Height, g)

        'Create a graphics object for outBitmap to allow drawing.
        Dim newg As Graphics = Graphics.FromImage(outBmp)

        Dim cutRect As Rectangle
        Dim cutDestRect As Rectangle

        If aCutLeft Then
            cutRect = New Rectangle(theBmp.Width \ 2, 0, theBmp.Width \ 2, theBmp.Height)
            cutDestRect = New Rectangle(theBmp.Width \ 2, 0, theBmp.Width \ 2, theBmp.Height)
        Else
            ' The lower half keeps one column more than half, overlapping the right half's first
            ' column. For example, width 100 gives columns 0–50 here and 50–99 for the top half.
            cutRect = New Rectangle(0, 0, theBmp.Width \ 2 + 1, theBmp.Height)
            cutDestRect = New Rectangle(0, 0, theBmp.Width \ 2 + 1, theBmp.Height)
        End If

        newg.DrawImage(theBmp, cutRect, cutDestRect, GraphicsUnit.Pixel)

        'Cleanup
        theBmp.Dispose()
        g.Dispose()
        newg.Dispose()

        'Add to sprite
        aSprite.AddBitmap(outBmp, Me)

    End Sub

    Private Sub HalfImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        'Check if a sprite is under the mouse
        For Each aSprite As SpriteClass In m_LowImages
            If aSprite.IsUnder(e.X, e.Y, False) Then
                Me.Cursor = Cursors.Hand
                Exit For
            End If
        Next

        'Check if a sprite is currently grabbed
        If Not m_Grabbed Is Nothing Then
            ' Keeps the grabbed half centred on the cursor.
            m_Grabbed.SetPos(e.X - (m_Grabbed.m_Rect.Width * 0.5), e.Y - (m_Grabbed.m_Rect.Height * 0.5))

            m_Grabbed.Invalidate()
        End If

    End Sub

    Private Sub HalfImage_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If m_Grabbed Is Nothing Then

            'Check if a image is pressed
            For Each aSprite As SpriteClass In m_LowImages
                ' Picking up and dropping take two separate clicks; the drop happens in the Else
                ' branch.
                If aSprite.IsUnder(e.X, e.Y, False) And aSprite.m_ID = 1 Then

                    m_PickSnd.PlayMedia(False, False)
                    m_Grabbed = aSprite
                    Exit For
                End If
            Next

        Else

            'Check if a image is pressed
            DropGrabbed(e.X, e.Y)

            CheckIfGameOver()

        End If

    End Sub

    Private Sub DropGrabbed(ByVal aX As Single, ByVal aY As Single)

        'If grabbed is true and mouse is then dropped then check if sprite is over dropped sprite
        Dim b As Boolean = False
        For Each aSprite In m_TopImages
            If aSprite.IsUnder(aX, aY, False) Then
                'Check if correct image
                If aSprite.m_Speech = m_Grabbed.m_Speech Then
                    aSprite.PlaySpeech()
                    m_Grabbed.SetRect(aSprite.m_Rect)
                    m_Grabbed.m_ID = 0
                    b = True
                Else
                    m_WrongSnd.PlayMedia(False, False)
                End If
                ' Only the first top image under the drop point is checked.
                Exit For
            End If
        Next

        If Not b Then
            ' On a miss or a wrong match, the half goes back to its own slot, kept in m_DataRect.
            m_Grabbed.SetRect(m_Grabbed.m_DataRect)
        End If
        m_Grabbed = Nothing
        Me.Refresh()

    End Sub

    Private Sub CheckIfGameOver()

        'Check if the game is done
        For Each aSprite As SpriteClass In m_LowImages
            If aSprite.m_ID = 1 Then Exit Sub
        Next

        'All was OK, end the game
        If m_Panda.m_bVisible Then
            m_Panda.StartAnim(250, Me)
            m_Panda.PlaySound()
            ' With 250 ms per frame, the timer fires after one full run of the animation. For
            ' example, 8 frames give 2000 ms.
            AnimTimer.Interval = 250 * m_Panda.GetNumFrames
        Else
            AnimTimer.Interval = 500
        End If
        AnimTimer.Start()

    End Sub

    Private Sub AnimTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AnimTimer.Tick

        ' Stopping here makes the timer fire only once per finished game before NewGameTimer takes
        ' over.
        AnimTimer.Stop()
        NewGameTimer.Start()

    End Sub

    Private Sub HalfImage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        m_Background.Draw(e.Graphics, False)

        'Draw top pos list
        For Each aRect As Rectangle In m_TopPosList
            m_ImgFrame.DrawAt(e.Graphics, aRect)
        Next

        'Draw top image list
        For Each aSprite As SpriteClass In m_TopImages
            aSprite.Draw(e.Graphics, False)
        Next

        'Draw low pos list
        For Each aRect As Rectangle In m_LowPosList
            m_ImgFrame.DrawAt(e.Graphics, aRect)
        Next

        ' Lower halves are drawn after the top row, so a placed half covers the top half it was
        ' dropped on.
        For Each aSprite As SpriteClass In m_LowImages
            aSprite.Draw(e.Graphics, False)
        Next

        'Draw the common game interface (score, timer etc.)
        Me.DrawCommonMainFrame(e.Graphics)
        Me.DrawCommonButtons(e.Graphics)

        ' Drawn last so the mascot stays above everything else.
        m_Panda.Draw(e.Graphics, False)

    End Sub

End Class
