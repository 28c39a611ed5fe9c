' Runs a jigsaw game on a form: a picture is drawn into an offscreen bitmap, cut into 4, 6 or 8
' pieces laid out in a two-row grid, and the pieces are scattered over a holding area to the right
' for the player to put back. NewGame picks the piece count from the profile level and builds
' m_DropPos and m_PuzzlePos. It then draws either a letter pair or a word with its picture and
' hands the bitmap to AddPuzzleParts. Mouse clicks grab and drop pieces through m_GrabID; once no
' piece is active, m_ShowTimer plays the speech, then a random rabbit animation runs on
' m_RabbitTimer and finally NewGameTimer is started.
Option Explicit On

Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class TreePuzzle
    Inherits GameBaseForm

    Dim m_Image As New SpriteClass
    Dim m_Frame As New SpriteClass

    Dim m_Tree As New SpriteClass
    Dim m_Grass As New SpriteClass
    Dim m_Clouds As New SpriteClass

    Dim m_RabbitEar As New SpriteClass
    Dim m_RabbitClap As New SpriteClass
    Dim m_RabbitToe As New SpriteClass
    ''' <summary>
    ''' The rabbit sprite currently animating, or Nothing between animations; RabbitTimer_Tick steps
    ''' it and clears it when its frames run out.
    ''' </summary>
    Dim m_ActiveRabbit As SpriteClass = Nothing

    ''' <summary>
    ''' Letter sprites of the current word, filled by LoadWordAndLetterImage and drawn into the top
    ''' half of the image puzzle.
    ''' </summary>
    Dim m_Letters As New Collection

    ''' <summary>
    ''' Piece sprites in cutting order, so index i is also the m_ID of the piece whose correct place
    ''' is m_DropPos(i); m_GrabID indexes this collection.
    ''' </summary>
    Dim m_PuzzleImages As New Collection
    ''' <summary>
    ''' Holding-area rectangles where the pieces start; a shuffled copy is used for each game.
    ''' </summary>
    Dim m_PuzzlePos As New Collection
    ''' <summary>
    ''' Target grid in form coordinates, first row left to right and then the second row; its first
    ''' rectangle's corner is the origin of the puzzle bitmap.
    ''' </summary>
    Dim m_DropPos As New Collection

    ''' <summary>
    ''' Form area the assembled picture fills; also the size of the bitmap that is cut into pieces.
    ''' </summary>
    Dim m_ImagePosRect As Drawing.Rectangle

    Dim m_NumParts As Integer = 4
    Dim m_RabbitID As Integer = 1
    ''' <summary>
    ''' -1 while no piece is held, otherwise the 1-based index of the held piece in m_PuzzleImages.
    ''' </summary>
    Dim m_GrabID As Integer = -1

    ''' <summary>
    ''' Tag holds the reveal phase: 0 before the speech plays, 1 while waiting for it to finish.
    ''' </summary>
    Dim m_ShowTimer As New Timer
    Dim m_RabbitTimer As New Timer

    ''' <summary>
    ''' Reopened with a new wave file each time a rabbit appears.
    ''' </summary>
    Dim m_ShowSnd As New MMedia

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        m_GameBaseName = "letters"
        m_GameName = "treepuzzle"
    End Sub

    ''' <summary>
    ''' Order matters: SetupForm sizes the sprites loaded by LoadGfx and sets m_ImagePosRect, which
    ''' NewGame needs to lay out and cut the puzzle.
    ''' </summary>
    Private Sub TreePuzzle_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick
        AddHandler m_RabbitTimer.Tick, AddressOf RabbitTimer_Tick

        LoadLevelWordList(True)

        SetLetterPath(g_Profile.m_Capital(GetMixID()))

        LoadGfx()

        SetupForm()
        NewGame()
    End Sub

    Private Sub LoadGfx()
        m_Tree.Load(AppPath() + "gfx\treepuzzle\tree.png", g_WPerc, g_HPerc, Me)
        m_Grass.Load(AppPath() + "gfx\treepuzzle\grass.png", g_WPerc, g_HPerc, Me)
        m_Clouds.Load(AppPath() + "gfx\treepuzzle\clouds.png", g_WPerc, g_HPerc, Me)

        ' Each rabbit's frames are loaded in turn into one sprite with two-digit file numbers, 01
        ' to 18 here; SetFrame and NextFrame step through them later.
        For i As Integer = 1 To 18
            If (i < 10) Then
                m_RabbitEar.Load(AppPath() + "gfx\treepuzzle\rabbitear0" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            Else
                m_RabbitEar.Load(AppPath() + "gfx\treepuzzle\rabbitear" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            End If
        Next

        ' The clap animation has 17 frames and the toe animation 21, named the same way.
        For i As Integer = 1 To 17
            If (i < 10) Then
                m_RabbitClap.Load(AppPath() + "gfx\treepuzzle\rabbitclap0" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            Else
                m_RabbitClap.Load(AppPath() + "gfx\treepuzzle\rabbitclap" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            End If
        Next

        For i As Integer = 1 To 21
            If (i < 10) Then
                m_RabbitToe.Load(AppPath() + "gfx\treepuzzle\rabbittoe0" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            Else
                m_RabbitToe.Load(AppPath() + "gfx\treepuzzle\rabbittoe" + i.ToString + ".png", g_WPerc, g_HPerc, Me)
            End If
        Next

        LoadMascotAnim("speecha")
    End Sub

    ''' <summary>
    ''' Seeds Random with the current millisecond and picks one of four categories and a number from
    ''' 0 to 8, so a file such as framec5.gif is chosen.
    ''' </summary>
    Private Sub LoadRndFrame()
        Dim d As DateTime = DateTime.Now
        Dim r As New Random(d.Millisecond)

        Dim Categories() As String = {"a", "b", "c", "d"}

        ' The previous game's frame is released before the new one is loaded into the same sprite.
        m_Frame.CleanUp()

        m_Frame.Load(AppPath() & "\gfx\treepuzzle\frames\frame" & Categories(r.Next(0, 4)) & r.Next(0, 9) & ".gif", g_WPerc, g_HPerc, Me)
    End Sub

    Private Sub TreePuzzle_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Timers are stopped first so no tick runs against sprites being cleaned up.
        Me.StopTimers()

        RemoveHandler m_ShowTimer.Tick, AddressOf ShowTimer_Tick
        RemoveHandler m_RabbitTimer.Tick, AddressOf RabbitTimer_Tick

        m_Image.CleanUp()
        m_Frame.CleanUp()

        m_Tree.CleanUp()
        m_Grass.CleanUp()
        m_Clouds.CleanUp()


        m_RabbitEar.CleanUp()
        m_RabbitClap.CleanUp()
        m_RabbitToe.CleanUp()

        CleanUpSpriteColl(m_Letters)
        CleanUpSpriteColl(m_PuzzleImages)
        m_ShowSnd.CloseMedia()
    End Sub

    ''' <summary>
    ''' NewGameTimer belongs to the base form; stopping all three cancels any reveal, rabbit or
    ''' restart step still pending.
    ''' </summary>
    Private Sub StopTimers()
        NewGameTimer.Stop()
        m_ShowTimer.Stop()
        m_RabbitTimer.Stop()
    End Sub

    Private Sub SetupPuzzlePos()
        Dim h As Integer
        Dim startX As Integer = m_ImagePosRect.X
        Dim w As Integer
        Dim x As Integer = startX
        Dim y As Integer = m_ImagePosRect.Y

        ' Pieces are half the picture's height and as wide as the picture divided by half the
        ' piece count; 608x450 with 8 parts gives 152x225 pieces in two rows of four.
        w = CInt(m_ImagePosRect.Width / (m_NumParts * 0.5))
        h = CInt(m_ImagePosRect.Height * 0.5)

        m_DropPos.Clear()
        'Calculate puzzle part positions
        For i As Integer = 1 To m_NumParts
            m_DropPos.Add(New Drawing.Rectangle(x, y, w, h))
            x += w
            ' After the first half of the pieces the second row starts back at the left edge.
            If (i = m_NumParts / 2) Then
                x = startX
                y += h
            End If
        Next

        ' The holding area starts at 55% of the client width and spaces the same-size pieces 10%
        ' apart; at 1600 wide with 4 parts of 304x225 the slots start at x 880 and 1214, and the
        ' second row at y 356 when the top is 108.
        startX = CInt(Me.ClientRectangle.Width * 0.55)
        x = startX
        y = m_ImagePosRect.Y
        m_PuzzlePos.Clear()
        For i As Integer = 1 To m_NumParts
            ' The rectangle is taken before x advances, so the first slot sits exactly at startX.
            Dim part As New Drawing.Rectangle(x, y, w, h)
            x = CInt(x + w * 1.1)
            If (i = m_NumParts * 0.5) Then
                x = startX
                y = CInt(y + h * 1.1)
            End If
            m_PuzzlePos.Add(part)
        Next
    End Sub

    Public Overrides Sub NewGame()
        ' Pending timers are stopped and the last game's sprites released before anything is
        ' rebuilt.
        Me.StopTimers()

        m_Image.CleanUp()
        ' Resets the reveal phase so the next completed puzzle starts with the speech.
        m_ShowTimer.Tag = 0
        m_GrabID = -1

        CleanUpSpriteColl(m_PuzzleImages)
        CleanUpSpriteColl(m_Letters)

        LoadRndFrame()

        ' Levels 0, 1 and 2 give 4, 6 and 8 pieces, level 3 a random choice of these, and any
        ' other level keeps 8.
        m_NumParts = 8
        Dim aPossibleNumParts() As Integer = {4, 6, 8}
        If (g_Profile.m_Level(Me.GetMixID) = 0) Then
            m_NumParts = 4
        End If
        If (g_Profile.m_Level(Me.GetMixID) = 1) Then
            m_NumParts = 6
        End If
        If (g_Profile.m_Level(Me.GetMixID) = 2) Then
            m_NumParts = 8
        End If
        If (g_Profile.m_Level(Me.GetMixID) = 3) Then
            m_NumParts = aPossibleNumParts(m_Rnd.Next(0, 3))
        End If


        ' Both grids must exist before either Create method runs, as AddPuzzleParts cuts along
        ' m_DropPos and places pieces on m_PuzzlePos.
        SetupPuzzlePos()
        ' Half the games show a letter pair, the others a word with its picture.
        If (m_Rnd.Next(0, 2) = 1) Then
            CreateLetterPuzzle()
        Else
            CreateImagePuzzle()
        End If

        m_StopBtn.m_bVisible = True
        m_NextBtn.m_bVisible = True
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Draws the same random letter, loaded under both letter paths, into the left and right halves
    ''' of a bitmap the size of m_ImagePosRect, then cuts it.
    ''' </summary>
    Private Sub CreateLetterPuzzle()
        Dim bm As New Bitmap(m_ImagePosRect.Width, m_ImagePosRect.Height)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim r As New Random(DateTime.Now.Millisecond)

        Dim nLetter As Integer = r.Next(0, g_Alfabet.Count)
        Dim sLetter As String = g_Alfabet.Item(nLetter)

        ' The letter path is switched between the two loads so each sprite comes from a different
        ' set.
        SetLetterPath(True)
        Dim l As SpriteClass = LoadLetterImage(Me, sLetter, False, True)
        Dim rlContent As New RectangleF(0, 0, bm.Width / 2, bm.Height)

        SetLetterPath(False)
        Dim li As SpriteClass = LoadLetterImage(Me, sLetter, False, True)

        Dim riContent As New RectangleF(bm.Width / 2, 0, bm.Width / 2, bm.Height)

        ' The speech is read before CleanUp releases the sprite, so it can be reloaded below.
        Dim sSpeech As String = li.m_Speech

        l.PlaceInRect(rlContent, 0, True)
        li.PlaceInRect(riContent, 0, True)

        Dim blackPen As New Pen(Drawing.Color.Black, 2)
        Dim mainContent As New RectangleF(0, 0, m_ImagePosRect.Width, m_ImagePosRect.Height)
        ' The random frame fills the bitmap, then a white panel inset 2% on each side covers its
        ' middle so only a border of the frame shows.
        m_Frame.m_Rect = mainContent
        m_Frame.Draw(g, False)

        mainContent.X = m_ImagePosRect.Width * 0.02
        mainContent.Y = m_ImagePosRect.Height * 0.02
        mainContent.Width = m_ImagePosRect.Width * 0.96
        mainContent.Height = m_ImagePosRect.Height * 0.96

        g.FillRectangle(Brushes.White, mainContent)
        g.DrawRectangle(blackPen, Rectangle.Round(mainContent))

        ' A second outline one pixel in traces the bitmap's outer edge.
        g.DrawRectangle(blackPen, New Rectangle(1, 1, m_ImagePosRect.Width - 2, m_ImagePosRect.Height - 2))
        blackPen.Dispose()

        l.Draw(g, False)
        li.Draw(g, False)

        AddPuzzleParts(bm)

        l.CleanUp()
        li.CleanUp()
        ' MMedia names a device by its file, so the speech that l and li closed is opened anew here.
        m_Image.LoadSpeech(sSpeech)

        bm.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Builds the word puzzle: the word's letters across the top half of the bitmap and its picture
    ''' in the bottom half.
    ''' </summary>
    Private Sub CreateImagePuzzle()
        ' Uses the profile's letter path again, since a letter puzzle may have left it switched.
        SetLetterPath(g_Profile.m_Capital(Me.GetMixID()))
        LoadWordAndLetterImage(Me, m_WordList.NextWord(), m_Image, m_Letters)
        m_Image.PlaceInRect(m_ImagePosRect, 0, True)

        Dim bm As New Bitmap(m_ImagePosRect.Width, m_ImagePosRect.Height)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim blackPen As New Pen(Drawing.Color.Black, 2)
        Dim mainContent As New RectangleF(0, 0, m_ImagePosRect.Width, m_ImagePosRect.Height)
        m_Frame.SetRect(mainContent)
        m_Frame.Draw(g, False)

        mainContent.X = m_ImagePosRect.Width * 0.02
        mainContent.Y = m_ImagePosRect.Height * 0.02
        mainContent.Width = m_ImagePosRect.Width * 0.96
        mainContent.Height = m_ImagePosRect.Height * 0.96

        g.FillRectangle(Brushes.White, mainContent)
        g.DrawRectangle(blackPen, Rectangle.Round(mainContent))

        g.DrawRectangle(blackPen, New Rectangle(1, 1, m_ImagePosRect.Width - 2, m_ImagePosRect.Height - 2))
        blackPen.Dispose()

        Dim w As Single = 0
        Dim h As Single = 0

        ' Shrinks every letter by one more pixel per pass, starting at half the picture height,
        ' until their total width fits within the bitmap less two pixels; an empty letter list
        ' ends after one pass with a width of 0.
        Do
            w = 0
            For Each l As SpriteClass In m_Letters
                l.SetHeight(CInt(m_ImagePosRect.Height * 0.5 - h), True)
                w += l.m_Rect.Width
            Next
            h += 1
        Loop Until w <= m_ImagePosRect.Width - 2

        ' Centres the row horizontally; letters shorter than the top half are centred vertically
        ' within it, taller ones start at the top.
        Dim x As Single = m_ImagePosRect.Width / 2 - w / 2
        Dim y As Single
        For i As Integer = 1 To m_Letters.Count
            Dim l As SpriteClass = m_Letters(i)
            y = 0
            If (l.m_Rect.Height < m_ImagePosRect.Height / 2) Then
                y = (m_ImagePosRect.Height / 2 - l.m_Rect.Height) / 2
            End If
            l.SetPos(x, y)
            l.Draw(g, False)
            x += l.m_Rect.Width
        Next

        'Setup image position rectangle to be half part of height
        m_Image.PlaceInRect(New Rectangle(0, m_ImagePosRect.Height / 2, m_ImagePosRect.Width, m_ImagePosRect.Height / 2), 0, True)
        ' Drawn after being placed in the lower half in bitmap coordinates, which replaces the
        ' form placement made after loading.
        m_Image.Draw(g, False)

        AddPuzzleParts(bm)

        bm.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Cuts the bitmap into one sprite per drop slot and puts each on a shuffled holding slot.
    ''' </summary>
    Private Sub AddPuzzleParts(ByRef aPuzzleImage As Bitmap)

        Dim r As System.Drawing.Rectangle
        'Randomize puzzle positions
        Dim PuzzlePosCopy As New Collection
        For Each r In m_PuzzlePos
            Dim part As Drawing.Rectangle = r
            PuzzlePosCopy.Add(part)
        Next
        ShuffleCollection(PuzzlePosCopy)

        'Cut parts into each puzzle part
        Dim cx As Single = m_DropPos(1).x
        ' cx and cy are the form position of the first drop slot, which is the bitmap's top-left
        ' corner; subtracting them turns each slot into bitmap coordinates, so with the grid at
        ' (160,108) a slot at (464,108) is cut from (304,0).
        Dim cy As Single = m_DropPos(1).y
        Dim src As Drawing.Rectangle
        Dim g As Graphics

        For i As Integer = 1 To m_DropPos.Count
            Dim r2 As System.Drawing.Rectangle
            r2 = m_DropPos(i)
            Dim r3 As System.Drawing.Rectangle
            r3 = PuzzlePosCopy(i)

            Dim dest As Drawing.Rectangle = r2
            Dim imgPart As New Bitmap(dest.Width, dest.Height)
            g = Graphics.FromImage(imgPart)
            src = New Drawing.Rectangle(0, 0, imgPart.Width, imgPart.Height)
            'Cut part from original image

            dest.X = CInt(dest.X - cx)
            dest.Y = CInt(dest.Y - cy)

            ' DrawImage takes the destination first: src is the whole new part bitmap and dest is
            ' the region read from the puzzle image.
            g.DrawImage(aPuzzleImage, src, dest, GraphicsUnit.Pixel)
            Dim sprite As New SpriteClass
            ' The starting slot is kept in m_HitX and m_HitY so a wrong drop can send the piece
            ' back.
            sprite.m_HitX = r3.X
            sprite.m_HitY = r3.Y

            sprite.m_Rect = r3
            sprite.m_ImageRect = r3

            sprite.SetBorder(Drawing.Color.Black, -1)
            sprite.m_BorderPen.Width = 2
            sprite.SetBackground(Drawing.Color.White)

            ' m_ID records the slot the piece was cut from, which is the only slot that accepts
            ' it.
            sprite.m_ID = i
            sprite.m_bActive = True
            sprite.AddBitmap(imgPart, Me)
            m_PuzzleImages.Add(sprite)
            g.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Starts the reveal once every piece has been dropped in place and made inactive.
    ''' </summary>
    Private Sub IsGameOver()
        Dim bIsOver As Boolean = True
        Dim sprite As SpriteClass
        For Each sprite In m_PuzzleImages
            If sprite.m_bActive = True Then
                bIsOver = False
            End If
        Next

        If (bIsOver = True) Then
            m_ShowTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Hides all three rabbits, then shows one chosen at random (1 to 3) from its first frame with
    ''' its matching sound, and starts the frame timer.
    ''' </summary>
    Private Sub StartRndRabbit()
        Dim r As New Random(DateTime.Now.Millisecond)
        Dim r2 As Integer = r.Next(1, 4)

        m_RabbitClap.m_bVisible = False
        m_RabbitEar.m_bVisible = False
        m_RabbitToe.m_bVisible = False

        If (r2 = 1) Then
            m_ActiveRabbit = m_RabbitClap
            m_ShowSnd.OpenMedia(AppPath() + "sfx\treepuzzle\rabbitclap.wav")
        End If
        If (r2 = 2) Then
            m_ActiveRabbit = m_RabbitEar
            m_ShowSnd.OpenMedia(AppPath() + "sfx\treepuzzle\rabbitear.wav")
        End If
        If (r2 = 3) Then
            m_ActiveRabbit = m_RabbitToe
            m_ShowSnd.OpenMedia(AppPath() + "sfx\treepuzzle\rabbittoe.wav")
        End If

        m_ActiveRabbit.SetFrame(0, True)
        m_ActiveRabbit.m_bVisible = True
        m_ShowSnd.PlayMedia(False, False)

        m_RabbitTimer.Start()
    End Sub

    Private Sub TreePuzzle_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
        ' Placing a piece takes two clicks: the first grabs the first active piece under the
        ' cursor, the second drops it.
        If (m_GrabID < 0) Then
            For i As Integer = 1 To m_PuzzleImages.Count
                Dim CurImage As SpriteClass = m_PuzzleImages(i)
                If (CurImage.IsUnder(e.X, e.Y, False) And CurImage.m_bActive) Then
                    m_GrabID = i
                    Return
                End If
            Next
        Else
            ' 0 means the click hit no slot; since piece IDs start at 1 that counts as a wrong
            ' drop.
            Dim MouseDropPos As Integer = 0
            Dim r As System.Drawing.Rectangle
            Dim CurImage As SpriteClass = m_PuzzleImages(m_GrabID)

            For i As Integer = 1 To m_DropPos.Count
                r = m_DropPos(i)
                If r.Contains(e.X, e.Y) Then
                    MouseDropPos = i
                    Exit For
                End If
            Next

            ' On a match r still holds the slot found above because the loop exited there, so the
            ' piece snaps to it and is made inactive to lock it.
            If (MouseDropPos = CurImage.m_ID) Then
                m_CorrectSnd.PlayMedia(False, False)
                CurImage.m_bActive = False
                CurImage.SetPos(r.X, r.Y)
            Else
                m_WrongSnd.PlayMedia(False, False)
                ' A wrong drop returns the piece to its holding slot.
                CurImage.SetPos(CInt(CurImage.m_HitX), CInt(CurImage.m_HitY))
            End If
            m_GrabID = -1
            ' The grab is released before the end check, so a finished puzzle never has a held
            ' piece.
            IsGameOver()
        End If

        Me.Refresh()
    End Sub

    Private Sub TreePuzzle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        ' The held piece follows the cursor centred under it; inactive pieces cannot be held, as
        ' the grab click checks m_bActive.
        If (m_GrabID > 0) Then
            Dim CurImage As SpriteClass = m_PuzzleImages(m_GrabID)
            CurImage.SetPos(CInt(e.X - CurImage.m_Rect.Width / 2), CInt(e.Y - CurImage.m_Rect.Height / 2))
            CurImage.Invalidate()
            Me.Cursor = Windows.Forms.Cursors.Hand
        End If

        ' The hand cursor is also shown over any piece, held or not.
        For Each s As SpriteClass In m_PuzzleImages
            If (s.IsUnder(e.X, e.Y, False)) Then
                Me.Cursor = Windows.Forms.Cursors.Hand
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs twice per finished puzzle: with Tag 0 it removes piece borders and plays the speech,
    ''' then waits its length plus a second (1500 ms of speech gives 2500 ms); with Tag 1 it resets
    ''' the phase and starts a rabbit.
    ''' </summary>
    Private Sub ShowTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        m_ShowTimer.Stop()
        'Change to show image and start timer to hide image
        For Each s As SpriteClass In m_PuzzleImages
            s.m_bUseBorder = False
        Next
        Me.Refresh()

        If (m_ShowTimer.Tag = 0) Then
            m_ShowTimer.Interval = CInt(m_Image.SpeechLen + 1000)
            m_ShowTimer.Tag = 1
            m_ShowTimer.Start()
            m_Image.PlaySpeech()
        Else
            m_ShowTimer.Tag = 0
            StartRndRabbit()
        End If
    End Sub

    ''' <summary>
    ''' Advances the active rabbit one frame per tick; when NextFrame returns False the animation is
    ''' over and NewGameTimer is started.
    ''' </summary>
    Private Sub RabbitTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' If no rabbit is active one is started first so the step below has a sprite.
        If (m_ActiveRabbit Is Nothing) Then

            StartRndRabbit()
        End If
        If m_ActiveRabbit.NextFrame(False, True) = False Then
            m_RabbitTimer.Stop()
            m_ActiveRabbit = Nothing

            NewGameTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Draw order sets the layering: sky colour, grass, clouds and tree, then the rabbits, the
    ''' pieces, and the held piece a second time so it stays above the others; the common frame and
    ''' buttons go last.
    ''' </summary>
    Private Sub TreePuzzle_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        e.Graphics.Clear(Drawing.Color.FromArgb(144, 221, 246))

        m_Grass.Draw(e.Graphics, False)
        m_Clouds.Draw(e.Graphics, False)
        m_Tree.Draw(e.Graphics, False)

        m_RabbitEar.Draw(e.Graphics, False)
        m_RabbitClap.Draw(e.Graphics, False)
        m_RabbitToe.Draw(e.Graphics, False)

        For Each s As SpriteClass In m_PuzzleImages
            s.Draw(e.Graphics, False)
        Next
        If (m_GrabID > 0) Then
            Dim Image = m_PuzzleImages(m_GrabID)
            Image.Draw(e.Graphics)
        End If

        DrawCommonMainFrame(e.Graphics)
        DrawCommonButtons(e.Graphics)
    End Sub

    Private Sub SetupForm()
        ' The sky is cleared in Paint, so the main frame is not used.
        SetupCommonInterface(Me, False)
        ' Stop and next buttons and the star and mascot extras are shown when their profile flags
        ' for this game are nonzero.
        ToogleCommonButtons(g_Profile.m_GameStopBtn(GetMixID()) <> 0, g_Profile.m_NextBtn(GetMixID()) <> 0, False, False)
        ToogleCommonExtras(g_Profile.m_Star(GetMixID()) <> 0, g_Profile.m_Mascot(GetMixID()) <> 0)

        Dim w As Integer = Me.ClientRectangle.Width
        Dim h As Integer = Me.ClientRectangle.Height

        ' The drop grid sits left of the holding area, which starts at 55% of the width and takes
        ' about 1.05 times its height; 1600x900 gives 608x450 at (160,108).
        m_ImagePosRect = New Drawing.Rectangle(CInt(w * 0.1), CInt(h * 0.12), CInt(w * 0.38), CInt(h * 0.5))

        ' Clouds and grass span the width at the top and bottom edges; the tree is 85% of the
        ' height and stands on the bottom edge at the left.
        m_Clouds.SetWidth(w)
        m_Clouds.SetPos(0, 0)
        m_Grass.SetWidth(w)
        m_Grass.SetPos(0, CInt(h - m_Grass.m_Rect.Height))
        m_Tree.SetHeight(CInt(h * 0.85))
        m_Tree.SetPos(0, CInt(h - m_Tree.m_Rect.Height))

        ' The rabbits wait hidden at the foot of the tree until StartRndRabbit shows one.
        For Each aRabbit As SpriteClass In New SpriteClass() {m_RabbitEar, m_RabbitClap, m_RabbitToe}
            ' Each rabbit is 30% of the height, overlaps the tree's right edge by 30% of its own
            ' width and stands 3% of the height above the bottom.
            aRabbit.SetHeight(CInt(h * 0.3))
            aRabbit.SetPos(CInt(m_Tree.m_Rect.Right - aRabbit.m_Rect.Width * 0.3), CInt(h - aRabbit.m_Rect.Height - h * 0.03))
            aRabbit.m_bVisible = False
        Next

        ' A rabbit frame every 100 ms; the reveal begins half a second after the last piece is
        ' placed, until ShowTimer_Tick changes that interval.
        m_RabbitTimer.Interval = 100
        m_ShowTimer.Interval = 500
    End Sub

End Class
