Module CommonModule

    ' String with default version number
    Public Const VERSION As String = "1.0"

    'Default image size
    Public Const g_ImgW As Integer = 1600
    Public Const g_ImgH As Integer = 900

    'Global variables for percentage of original size
    Public g_HPerc As Single = 1.0F
    Public g_WPerc As Single = 1.0F

    'Declare the session records used in this project
    Public g_Profile As New Profile
    Public g_Licence As New Licence

    Public g_DefFont As String = "Arial"

    Public Function AppPath() As String

        Dim sPath As String

        sPath = My.Application.Info.DirectoryPath

        ' The trailing backslash lets callers append relative paths such as
        ' "gfx\buttons\stop1.png" directly.
        If sPath.EndsWith("\") = False Then sPath = sPath & "\"

        AppPath = sPath

    End Function

    Public Function FilePath(ByVal aPath As String) As String

        ' Image files are opened by the graphics library itself, which takes only this system's
        ' folder separator, unlike the file functions.
        FilePath = aPath.Replace("\"c, IO.Path.DirectorySeparatorChar)

    End Function

    Public Sub MirrorImage(ByVal anImage As Image)

        ' Mirrors left to right. Mono's graphics library leaves a bitmap that was drawn into
        ' unchanged by RotateNoneFlipX alone, but applies a half turn followed by an upside-down
        ' flip, which gives the same mirror image.
        anImage.RotateFlip(RotateFlipType.Rotate180FlipNone)
        anImage.RotateFlip(RotateFlipType.RotateNoneFlipY)

    End Sub

    Public Sub CleanUpSpriteList(ByRef aSpriteList As List(Of SpriteClass))

        Dim SpriteItem As SpriteClass

        For Each SpriteItem In aSpriteList

            If SpriteItem IsNot Nothing Then
                SpriteItem.CleanUp()
                SpriteItem = Nothing
            End If

        Next

        aSpriteList.Clear()

    End Sub

    Public Sub CleanUpSpriteColl(ByRef aSpriteColl As Collection)

        Dim SpriteItem As SpriteClass

        For Each SpriteItem In aSpriteColl

            If SpriteItem IsNot Nothing Then
                SpriteItem.CleanUp()
                SpriteItem = Nothing
            End If

        Next

        aSpriteColl.Clear()

    End Sub

    Public Sub ShuffleSpriteListPos(ByRef aList As List(Of SpriteClass))

        If aList.Count <= 0 Then Exit Sub

        Dim pList1 As New List(Of PointF)
        Dim pList2 As New List(Of PointF)
        Dim ranGen As Random
        Dim spr As SpriteClass
        Dim pt As PointF
        Dim iSprite As Integer
        Dim pAssign As PointF
        Dim iRanVal, ix, iy As Integer

        ranGen = New Random(System.DateTime.Now.Millisecond)

        ' Gather all sprite positions into a list
        For Each spr In aList

            pt.X = spr.m_Rect.X
            pt.Y = spr.m_Rect.Y
            pList1.Add(pt)

        Next

        For iSprite = 0 To aList.Count - 1

            'Draw value from the array
            iRanVal = ranGen.Next(0, pList1.Count)

            'Get the sprite's original position
            pAssign = New PointF(aList(iSprite).m_Rect.X, aList(iSprite).m_Rect.Y)

            'Check that dealt position is not same as original position
            For ix = 0 To pList1.Count - 1

                ' Steps forward cyclically from the drawn index to the first position that differs
                ' from the sprite's own; if only matching positions remain, the drawn one is used
                ' anyway.
                If pAssign = pList1(iRanVal) Then
                    iRanVal += 1
                    If iRanVal >= pList1.Count Then iRanVal = 0
                Else
                    Exit For
                End If

            Next

            'Save assignment in new array, and remove from old
            pList2.Add(pList1(iRanVal))
            ' Each position is dealt once, so pList2 is a permutation of the originals and
            ' pList2(i) belongs to aList(i). Only X and Y change, not the rectangle size.
            pList1.RemoveAt(iRanVal)

        Next

        ' Write shuffled coordinates into the sprites
        For iy = 0 To aList.Count - 1

            ' Positions are written only after all are dealt, because the check above compares
            ' against each sprite's original m_Rect; writing earlier would compare against already
            ' moved positions.
            aList(iy).m_Rect.X = pList2(iy).X
            aList(iy).m_Rect.Y = pList2(iy).Y

        Next

        pList1.Clear()
        pList2.Clear()

    End Sub

    Sub ShuffleList(Of T)(ByRef list As List(Of T))

        Dim ix, iy As Integer
        Dim temp As T

        Dim ranGenerator As New Random(System.DateTime.Now.Millisecond)

        For ix = 0 To list.Count - 1
            ' Next excludes its upper bound, so iy lies in ix to Count - 1 and an item may stay in
            ' place.
            iy = ranGenerator.Next(ix, list.Count)
            temp = list(iy)
            list(iy) = list(ix)
            list(ix) = temp
        Next

    End Sub

    Public Sub ShuffleCollection(ByRef aColl As Microsoft.VisualBasic.Collection)

        Dim ix As Integer
        Dim iVal As Integer
        Dim aList As New Microsoft.VisualBasic.Collection
        Dim ranGen As Random

        Randomize()
        ranGen = New Random(System.DateTime.Now.Millisecond)

        'Draw all values from collection as they are, and set into a new list randomly
        While aColl.Count > 0
            ' Collection indices are 1-based, so the bound is Count + 1, e.g. 1 to 4 for four
            ' items.
            iVal = ranGen.Next(1, aColl.Count + 1)
            aList.Add(aColl(iVal))
            aColl.Remove(iVal)
        End While

        'Write random list over existing collection
        For ix = 1 To aList.Count
            ' Items are re-added without keys, so any keys in the caller's collection are gone.
            aColl.Add(aList(ix))
        Next

        aList.Clear()

    End Sub

    Public Function CheckCharacterInput(ByRef aString As String, Optional ByRef isEmptyOK As Boolean = False) As Boolean

        If isEmptyOK = False Then
            If Len(aString) = 0 Then Return False
        End If

        Dim disalloweds() As String = _
            New String() _
            {"!", """", "@", "#", "£", "¤", "$", "%", "&", "/", "{", "(", "[", _
                ")", "]", "=", "}", "?", "+", "-", "\", "´", "`", "^", "~", "*", _
                "'", "<", ">", "|", ";", ",", ":", ".", "-", "_"}

        Dim s As String

        For Each s In disalloweds
            If aString.Contains(s) = True Then Return False
        Next

        Return True

    End Function

End Module
