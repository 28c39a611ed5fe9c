''' <summary>
''' Loads images and speech for a word and its individual letters as SpriteClass objects, using
''' folders under the application path and the current language. SetLetterPath chooses the uppercase
''' or lowercase letter image folder; lowercase is used until it is called. LoadWordAndLetterImage
''' replaces the word sprite and rebuilds the letter sprite collection, one sprite per character.
''' SetLetterSpeech later re-points each letter sprite's speech file using the word's letter sounds.
''' </summary>
Module CommonLangList
    Private m_ImagePath As String = AppPath() & "gfx\images\"
    Private m_LetterBasePath As String = AppPath() & "\gfx\letters\lower\"
    Public Sub SetLetterPath(ByVal aUseCaps As Boolean)
        Dim tmp As String = "upper"
        If (Not aUseCaps) Then
            tmp = "lower"
        End If
        m_LetterBasePath = AppPath() & "\gfx\letters\" & tmp & "\"
    End Sub

    '---------------------------------------------------------------------------
    Public Sub LoadWordAndLetterImage(ByRef aForm As Form, ByRef aWordData As WordDataClass, ByRef aSprite As SpriteClass, ByRef aLetterColl As Collection)
        LoadWordImage(aWordData, aForm, aSprite)
        LoadImageLetters(aForm, aWordData, aLetterColl)
    End Sub

    '---------------------------------------------------------------------------
    Public Sub LoadWordImage(ByRef aWordData As WordDataClass, ByRef aForm As Form, ByRef aSprite As SpriteClass)
        Dim tmpSpeechPath As String = AppPath() & "speech\" & g_Lang & "\"
        aSprite.CleanUp()
        ' The old sprite is cleaned up and replaced. Because the parameter is ByRef, the caller's
        ' variable now refers to the new sprite.
        aSprite = New SpriteClass
        aSprite.Load(m_ImagePath & aWordData.imageStr, g_WPerc, g_HPerc, aForm)
        aSprite.LoadSpeech(tmpSpeechPath & aWordData.speech)
        aSprite.LoadSound(AppPath() & "sfx\images\" & aWordData.sfx)
        aSprite.SetText(aWordData.word, True)
    End Sub

    '---------------------------------------------------------------------------
    Public Sub LoadImageLetters(ByRef aForm As Form, ByRef aWordData As WordDataClass, ByRef aLetterColl As Collection)
        Dim c As SpriteClass
        Dim i As Integer
        Dim tmpSprite As SpriteClass
        Dim tmpLetter As String

        ' Old letter sprites are cleaned up before the collection is cleared, so their resources
        ' are released and not just dropped.
        For Each c In aLetterColl
            c.CleanUp()
        Next

        aLetterColl.Clear()

        For i = 0 To aWordData.word.Length - 1
            tmpLetter = aWordData.word.Substring(i, 1)
            ' Letter sprites made here load only the simple image: aSimple is True and aFunny is
            ' False.
            tmpSprite = LoadLetterImage(aForm, tmpLetter, True, False)
            aLetterColl.Add(tmpSprite)
        Next
    End Sub

    '---------------------------------------------------------------------------
    Public Function LoadLetterImage(ByRef aForm As Form, ByVal aLetter As String,
                                    Optional ByVal aSimple As Boolean = True,
                                    Optional ByVal aFunny As Boolean = True) As SpriteClass
        ' Image files are named by the letter plus a suffix: 0 for the simple image and 1 for the
        ' funny one. For example, "a" uses "a0.png" and "a1.png" in the current letter folder.
        Dim tmpFileSimple As String = m_LetterBasePath & aLetter & "0.png"
        Dim tmpFileFunny As String = m_LetterBasePath & aLetter & "1.png"
        Dim tmpSprite As New SpriteClass

        If (aSimple = True) Then
            tmpSprite.Load(tmpFileSimple, g_WPerc, g_HPerc, aForm)
        End If
        If (aFunny = True) Then
            tmpSprite.Load(tmpFileFunny, g_WPerc, g_HPerc, aForm)
        End If
        tmpSprite.LoadSpeech(g_SpeechLetterPath & aLetter & ".wav")
        tmpSprite.m_Text = aLetter
        Return tmpSprite
    End Function

    '---------------------------------------------------------------------------
    Public Sub SetLetterSpeech(ByRef aWordData As WordDataClass,
                               ByRef aLetterColl As Collection,
                               ByVal isSounding As Boolean)
        Dim tmpPath As String = AppPath() & "speech\" & g_Lang & "\letters\"

        Dim i As Integer
        Dim tmpObj As SpriteClass
        For i = 0 To aWordData.word.Length - 1
            ' The loop stops early when the collection has fewer sprites than the word has
            ' letters. The collection is read 1-based, hence i + 1.
            If (i >= aLetterColl.Count) Then
                Return
            End If
            tmpObj = aLetterColl(i + 1)
            tmpObj.m_Speech = tmpPath & aWordData.letterSound(i) & ".wav"
            If (Not isSounding) Then
                ' When not sounding, a sound name longer than one character is cut to its first
                ' character. For example, "sh" uses "s.wav" instead of "sh.wav".
                If (aWordData.letterSound(i).Length > 1) Then
                    tmpObj.m_Speech = tmpPath & Left(aWordData.letterSound(i), 1) & ".wav"
                End If
            End If
            tmpObj.LoadSpeech(tmpObj.m_Speech)
        Next
    End Sub

End Module
