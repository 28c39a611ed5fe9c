''' <summary>
''' Holds the data for one vocabulary word, namely its strings, 15 letter slots with matching letter
''' sounds, and an optional bitmap, and provides a comparer that orders entries by word. Copy
''' duplicates another entry's fields and can reload the image. LoadImage and CleanUp both dispose
''' any bitmap already held before replacing or clearing it.
''' </summary>
Public Class WordDataComparer
	Implements System.Collections.Generic.IComparer(Of WordDataClass)

	Public Function Compare(ByVal x As WordDataClass, ByVal y As WordDataClass) As Integer Implements System.Collections.Generic.IComparer(Of WordDataClass).Compare
		' Uses String.CompareTo, so the order follows the current culture's string comparison.
		Return x.word.CompareTo(y.word)
	End Function
End Class

Public Class WordDataClass
	Public wordList As String
	Public word As String
	Public plural As String
	Public imageStr As String
	Public speech As String
	Public sfx As String
    Public m_Letter() As String
    Public letterSound() As String
    Public imagePic As Bitmap

	Public Sub New()
		wordList = ""
		word = ""
		plural = ""
		imageStr = ""
		speech = ""
		sfx = ""
		' ReDim with 14 creates elements 0 to 14, which gives 15 letter slots.
		ReDim m_Letter(14)
		ReDim letterSound(14)
		imagePic = Nothing
	End Sub

	Public Sub Copy(ByVal aWordData As WordDataClass, ByVal aLoadImage As Boolean)
		wordList = aWordData.wordList
		word = aWordData.word
		plural = aWordData.plural
		imageStr = aWordData.imageStr
		speech = aWordData.speech
		sfx = aWordData.sfx

		' Copies element by element into this object's own arrays, so the two entries do not share
		' arrays afterwards. It assumes the source arrays hold at least as many elements.
		For i As Integer = 0 To UBound(m_Letter)
			m_Letter(i) = aWordData.m_Letter(i)
            letterSound(i) = aWordData.letterSound(i)
        Next

        If aLoadImage Then
            LoadImage(imageStr)
        End If
    End Sub

    Public Sub LoadImage(ByVal aFileName As String, Optional ByVal aTextFlag As Boolean = False)
        ' Any previous bitmap is disposed first, so calling this again never keeps an old image.
        ' If the file is missing, imagePic ends up Nothing.
        If imagePic IsNot Nothing Then
            imagePic.Dispose()
            imagePic = Nothing
        End If

        If IO.File.Exists(g_ImagePath + aFileName) Then
            imagePic = Drawing.Image.FromFile(FilePath(g_ImagePath + aFileName))
        End If
    End Sub

	Public Sub CleanUp()
        If imagePic IsNot Nothing Then
            imagePic.Dispose()
            imagePic = Nothing
        End If

		wordList = ""
		word = ""
		plural = ""
		imageStr = ""
		speech = ""
		sfx = ""

		For i As Integer = 0 To UBound(m_Letter)
			m_Letter(i) = ""
			letterSound(i) = ""
		Next
	End Sub
End Class
