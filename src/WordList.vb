' Stores a list of word records in memory and reads and writes it as a UTF-8 text file. Each
' record takes five lines (word, plural, image, speech, sfx) and then one line per slot of the
' record's letterSound array, so LoadWordList reads exactly the layout that SaveWordList writes.
' Other methods add, remove, find, shuffle and step through the records. m_ListIndex remembers the
' position for NextWord.
Imports System.Windows.Forms.Form

Public Class WordList

    Public m_Name As String = ""
    Private m_WordDataList As New List(Of WordDataClass)
    Private m_ListIndex As Integer = 0
    Private m_bRandomize As Boolean = True

    ''' <summary>
    ''' Matches by exact, case-sensitive word. An existing record is updated in place from
    ''' aWordData; otherwise a new copy is added, so the caller's object is never stored.
    ''' </summary>
    Public Sub AddWord(ByVal aWordData As WordDataClass)
        Dim newWord As WordDataClass
        For Each oWord As WordDataClass In m_WordDataList
            If oWord.word = aWordData.word Then
                oWord.Copy(aWordData, False)
                Exit Sub
            End If
        Next
        newWord = New WordDataClass
        newWord.Copy(aWordData, False)
        m_WordDataList.Add(newWord)
    End Sub

    ''' <summary>
    ''' Removes only the first record whose word matches exactly, and reports whether one was found.
    ''' </summary>
    Public Function RemoveWord(ByVal aWord As String) As Boolean
        For i As Integer = 0 To m_WordDataList.Count - 1
            Dim oWord As WordDataClass = m_WordDataList(i)
            If oWord.word = aWord Then
                m_WordDataList.RemoveAt(i)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Replaces the list with the collection's items. The same objects are added, not copies, and
    ''' every item must be a WordDataClass. With aClearOrig the collection is emptied afterwards;
    ''' the items stay in this list.
    ''' </summary>
    Public Sub SetCollection(ByRef aWordColl As Collection, ByVal aClearOrig As Boolean)
        m_WordDataList.Clear()
        Dim word As WordDataClass
        For Each word In aWordColl
            m_WordDataList.Add(word)
        Next
        If aClearOrig Then
            aWordColl.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Returns False with a message box and leaves the list untouched if the name is empty or the
    ''' file is missing. After those checks the list is cleared before reading, so an exception
    ''' leaves only the records read so far and keeps the old m_Name.
    ''' </summary>
    Public Function LoadWordList(ByVal aWordList As String, ByVal aUseCapital As Boolean) As Boolean
        If aWordList = "" Then
            MsgBox("Internal Error. LoadWordList: No list specified.", CType(MsgBoxStyle.Critical + _
                    MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, MsgBoxStyle), Language.g_Title)
            Return False
        End If

        If (System.IO.File.Exists(aWordList) = False) Then
            MsgBox("Missing wordlist: " & aWordList, CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, MsgBoxStyle), Language.g_Title)
            Return False
        End If

        CleanUp()

        Dim oStreamReader As System.IO.StreamReader = Nothing
        Try
            oStreamReader = New System.IO.StreamReader(aWordList, System.Text.Encoding.UTF8)
            Dim oWordData As WordDataClass
            While oStreamReader.EndOfStream = False
                oWordData = New WordDataClass
                oWordData.wordList = aWordList
                oWordData.word = oStreamReader.ReadLine()
                oWordData.plural = oStreamReader.ReadLine()
                oWordData.imageStr = oStreamReader.ReadLine()
                oWordData.speech = oStreamReader.ReadLine()
                oWordData.sfx = oStreamReader.ReadLine()
                If (aUseCapital) Then
                    oWordData.word = UCase(oWordData.word)
                End If
                ' m_Letter gets one entry per character of the word, in the same case as the word
                ' when aUseCapital is set and lowercase otherwise. Slots beyond the word's length
                ' are left empty.
                For i As Integer = 0 To UBound(oWordData.m_Letter)
                    oWordData.m_Letter(i) = ""
                Next
                'Now break up the word into letters
                For s As Integer = 0 To oWordData.word.Length - 1
                    If (aUseCapital) Then
                        oWordData.m_Letter(s) = UCase(oWordData.word.Substring(s, 1))
                    Else
                        oWordData.m_Letter(s) = LCase(oWordData.word.Substring(s, 1))
                    End If
                Next
                For i As Integer = 0 To UBound(oWordData.letterSound)
                    oWordData.letterSound(i) = ""
                Next
                ' Reads one line per letterSound slot, so a file written with a different slot
                ' count would misalign all later records.
                For i As Integer = 0 To UBound(oWordData.letterSound)
                    oWordData.letterSound(i) = oStreamReader.ReadLine()
                Next
                m_WordDataList.Add(oWordData)
            End While
            oStreamReader.Close()
            oStreamReader.Dispose()
            oStreamReader = Nothing
        Catch ex As Exception
            If oStreamReader IsNot Nothing Then oStreamReader.Close()
            MsgBox("Internal Error. Could not load wordlist. LoadWordList: " & ex.Message, _
                CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, MsgBoxStyle), Language.g_Title)
            Return False
        End Try
        m_Name = aWordList
        Return True
    End Function

    ''' <summary>
    ''' The optional sort uses WordDataComparer before writing. Records with an empty word are
    ''' skipped. aFirstIsCapital writes "cAT" as "Cat" but only changes the file, not the word in
    ''' memory. An empty file name writes nothing.
    ''' </summary>
    Public Sub SaveWordList(ByVal aWordList As String, ByVal aSortFlag As Boolean, ByVal aFirstIsCapital As Boolean)
        If (aSortFlag) Then m_WordDataList.Sort(New WordDataComparer)
        Try
            Dim oStreamWriter As System.IO.StreamWriter
            If aWordList.Length = 0 Then Exit Sub
            oStreamWriter = New System.IO.StreamWriter(aWordList, False, System.Text.Encoding.UTF8)
            Dim index As Integer = 0
            For Each oWordData As WordDataClass In m_WordDataList
                If (oWordData.word.Length > 0) Then
                    If (aFirstIsCapital) Then
                        oStreamWriter.WriteLine(UCase(oWordData.word.Substring(0, 1)) & LCase(oWordData.word.Substring(1, Len(oWordData.word) - 1)))
                    Else
                        oStreamWriter.WriteLine(oWordData.word)
                    End If
                    oStreamWriter.WriteLine(oWordData.plural)
                    oStreamWriter.WriteLine(oWordData.imageStr)
                    oStreamWriter.WriteLine(oWordData.speech)
                    oStreamWriter.WriteLine(oWordData.sfx)
                    For Each sound As String In oWordData.letterSound
                        oStreamWriter.WriteLine(sound)
                    Next
                End If
            Next
            oStreamWriter.Close()
            oStreamWriter.Dispose()
            oStreamWriter = Nothing
        Catch ex As Exception
            MsgBox("Internal Error. SaveWordList: " & ex.Message, CType(MsgBoxStyle.Critical + MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, MsgBoxStyle), Language.g_Title)
        End Try
    End Sub

    ''' <summary>
    ''' Collects the distinct first letters of the words, in list order, using a case-sensitive
    ''' compare. Example: Apple, Ant, Bee, Cat give A, B, C. If fewer than aNumToFind exist, the
    ''' function returns False and leaves aLetterColl unchanged; otherwise it returns the first
    ''' aNumToFind letters, after an optional shuffle.
    ''' </summary>
    Public Function GetUniqueWordListLetters(ByVal aNumToFind As Integer, ByRef aLetterColl As Collection, Optional ByVal aShuffle As Boolean = True) As Boolean
        Dim sUniqueLetterColl As New Collection
        For Each uWord As WordDataClass In m_WordDataList
            Dim sLetter As String = uWord.word.Substring(0, 1)
            Dim bLetterFound As Boolean = False
            For i As Integer = 1 To sUniqueLetterColl.Count
                If (sLetter = sUniqueLetterColl.Item(i)) Then
                    bLetterFound = True
                    Exit For
                End If
            Next
            If (bLetterFound = False) Then
                sUniqueLetterColl.Add(sLetter)
            End If
        Next

        If (sUniqueLetterColl.Count < aNumToFind) Then
            Return False
        End If

        If (aShuffle) Then
            ShuffleCollection(sUniqueLetterColl)
        End If

        aLetterColl.Clear()
        For i As Integer = 1 To aNumToFind
            aLetterColl.Add(sUniqueLetterColl.Item(i))
        Next

        Return True
    End Function

    ''' <summary>
    ''' Changes only the word text; m_Letter keeps the case it was loaded with.
    ''' </summary>
    Public Sub AllToLower()
        For Each uWord As WordDataClass In m_WordDataList
            uWord.word = uWord.word.ToLower
        Next
    End Sub

    Public Sub AllToUpper()
        For Each uWord As WordDataClass In m_WordDataList
            uWord.word = uWord.word.ToUpper
        Next
    End Sub

    ''' <summary>
    ''' Advances before reading, so the first call returns index 1, not 0. Example with three words:
    ''' 1, 2, 0, 1, and so on. Returns Nothing for an empty list.
    ''' </summary>
    Public Function NextWord() As WordDataClass
        If (m_WordDataList.Count < 1) Then Return Nothing
        m_ListIndex += 1
        If (m_ListIndex >= m_WordDataList.Count) Then
            m_ListIndex = 0
        End If
        Return m_WordDataList(m_ListIndex)
    End Function

    ''' <summary>
    ''' Moves randomly chosen remaining records into a temporary list, then copies them back in that
    ''' order. The generator is seeded from the current millisecond.
    ''' </summary>
    Public Sub Shuffle()
        Dim tWordDataList As New List(Of WordDataClass)
        Dim r As New System.Random((DateTime.Now.Millisecond))
        While m_WordDataList.Count > 0
            Dim index As Integer = r.Next(0, m_WordDataList.Count)
            tWordDataList.Add(m_WordDataList(index))
            m_WordDataList.RemoveAt(index)
        End While
        For i As Integer = 0 To tWordDataList.Count - 1
            m_WordDataList.Add(tWordDataList(i))
        Next
        tWordDataList.Clear()
    End Sub

    ''' <summary>
    ''' Returns the internal list itself, so changes made by the caller change this WordList.
    ''' </summary>
    Public Function GetList() As List(Of WordDataClass)
        Return m_WordDataList
    End Function

    ''' <summary>
    ''' Case-insensitive; returns the position of the first match or -1.
    ''' </summary>
    Public Function GetWordIndex(ByVal aWord As String) As Integer
        For i As Integer = 0 To m_WordDataList.Count - 1
            Dim oWord As WordDataClass = m_WordDataList(i)
            If (oWord.word.ToUpper = aWord.ToUpper) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Case-insensitive lookup of the first matching record. The aWordList argument is not used in
    ''' the search. Returns Nothing when no record matches.
    ''' </summary>
    Public Function GetWord(ByVal aWordList As String, ByVal aWord As String) As WordDataClass
        For Each oWord As WordDataClass In m_WordDataList
            If (oWord.word.ToUpper = aWord.ToUpper) Then
                Return oWord
            End If
        Next
        Return Nothing
    End Function

    Public Sub CleanUp()
        m_WordDataList.Clear()
    End Sub

End Class
