Imports System.IO

Public Class Licence

    Public ISLICENCE As Boolean = True
    Public ISDEMO As Boolean = False
    Public ISTIMELIMITED As Boolean = False
    Private m_Name As String = ""
    Private m_Extra As String = ""
    Private m_Code(4) As String
    Public m_DemoPlayed As New List(Of Int32)

#Region "File"

    'Open Licence file and check details with code

    Public Function ReadFromFile(ByVal aFilePath As String) As Boolean

        ClearData()

        If File.Exists(aFilePath) = False Then

            Return False

        End If

        Try

            Dim myLicenceFile As StreamReader
            myLicenceFile = New StreamReader(aFilePath)

            m_Name = myLicenceFile.ReadLine
            m_Extra = myLicenceFile.ReadLine
            m_Code(0) = myLicenceFile.ReadLine
            m_Code(1) = myLicenceFile.ReadLine
            m_Code(2) = myLicenceFile.ReadLine
            m_Code(3) = myLicenceFile.ReadLine
            m_Code(4) = myLicenceFile.ReadLine

            myLicenceFile.Close()
            myLicenceFile.Dispose()
            myLicenceFile = Nothing

        Catch ex As Exception

            Return False

        End Try

        Return True

    End Function

    Private Sub ClearData()

        m_Name = ""
        m_Extra = ""
        m_Code(0) = ""
        m_Code(1) = ""
        m_Code(2) = ""
        m_Code(3) = ""
        m_Code(4) = ""

    End Sub

    Public Function CheckLicence(ByVal aSection As Int32) As Boolean

        If m_Name.Length = FALSE Or m_Code.Length = FALSE Then

            Return FALSE

        End If

        If m_Code(aSection) = GetLicenceFromName(m_Name, m_Extra, aSection) Then

            Return TRUE

        End If

    End Function

#End Region

#Region "Demo"

    Public Function IsPlayed(ByVal aGameId As Int32) As Boolean

        'check whether the game is in the list of played games

        For Each aPlayedGame As Int32 In m_DemoPlayed

            If aPlayedGame = aGameId Then

                Return TRUE

            End If

        Next

        Return FALSE

    End Function

#End Region

#Region "Get code"

    Public Function GetName() As String

        Return m_Name

    End Function
    Public Function GetExtra() As String

        Return m_Extra

    End Function

    Public Function GetCode(ByVal aSection As Int32) As String

        If aSection < 0 Or aSection > UBound(m_Code) Then

            Return ""

        End If

        Return m_Code(aSection)

    End Function

    Public Function GetLicenceFromName(ByVal aName As String, ByVal anExtra As String, ByVal aSection As Int32) As String

        Dim aPath As String = System.AppDomain.CurrentDomain.BaseDirectory
        Dim aLicence As String = ""

        'Purpose
        '
        'aName is the name to check. The licence codes returned can then be
        'written out on labels or printed out in a book. This allows the user to then enter the licence
        'code and it will be saved.

        'Three section arrays are used: myLocationIntegers, myAdder & myTriggerIndexes.

        'myLocationIntegers contains the number to times the Asc value of each letter.
        'myAdder contains the number * position each letter to add to the first number

        'the Asc value of each letter in the sentence is added to a value. The acumulating value
        'is then big number version of the name. By using different numbers to multipy and add the next
        'letter the 'big number' version of the name becomes harder to reverse engineer.

        'The licence number is split in the middle and a char taken from the name at the position
        'given by myTriggerFind is inserted there.

        Dim aNum As System.Int64 = 0
        Dim aNumDel As String
        Dim i As System.Int64
        Dim aLetter As String
        Dim myLocationIntegers() As System.Double
        Dim myAdder() As System.Double
        Dim myTriggerIndexes() As System.Int32       'the value added to the long numbered name.  

        myLocationIntegers = {1.45, 1.63, 1.38, 1.84, 1.35}
        myAdder = {2.5, 2.7, 2.2, 2.4, 2.8}
        myTriggerIndexes = {2345, 6533, 2652, 8632, 7632}

        Dim myTriggerFind() As Int32
        myTriggerFind = {3, 2, 6, 5, 4}                       'the divisor of the name length that picks the char to insert

        Dim myTrigger As String = ""

        If aSection <= 4 Then

            'to create a codeword you have to have more than 4 chars in the search name.

            If aName.Length > 4 Then

                For i = 0 To aName.Length - 1
                    aLetter = aName.Substring(i, 1)
                    aNum = aNum + AscW(aLetter)
                    aNum = aNum * myLocationIntegers(aSection)
                    aNum = aNum + (myAdder(aSection) * i)
                Next
                'I have changed the order the number is multipled and added
                'simply to confuse the frack out of any  reverse hackers.

                'note to self: It has to be consistently the same amoung all the editor license makers, they use this code.

                aNum = aNum + myTriggerIndexes(aSection)                                'this has to be consistent for all editor licence makers

                If anExtra.Length > 0 Then

                    aNum = aNum + (anExtra.Length * myAdder(aSection))    'this has to be consistent for all editor licence makers

                End If

                aLicence = aNum.ToString
                i = aLicence.Length / 2
                'now find a position to split the number and add an extra char based on part string.
                'the original idea was to choose a random char but no randomeise allowed here.
                myTrigger = ""
                Try
                    myTrigger = aName.Substring(aName.Length / myTriggerFind(aSection), 1)
                Catch ex As Exception

                End Try

                'if the char is a space
                If myTrigger = " " Then

                    myTrigger = "fm"

                End If

                aLicence = aLicence.Insert(i, myTrigger)

                Return aLicence

            End If

        End If

        Return ""

    End Function

    Public Sub SetName(ByVal aName As String)

        m_Name = aName

    End Sub
    Public Sub SetExtra(ByVal anExtra As String)

        m_Extra = anExtra

    End Sub
    Public Sub SetCode(ByVal aSection As Int32, ByVal aCode As String)

        If aSection < 0 Or aSection > UBound(m_Code) Then

            Exit Sub

        End If

        m_Code(aSection) = aCode

    End Sub

#End Region

#Region "CD"

    Public Function CheckCD(ByVal aTitleName As String) As Boolean

        Try

            Dim myDrives() As DriveInfo
            myDrives = DriveInfo.GetDrives()
            For Each aDrive As DriveInfo In myDrives

                If aDrive.DriveType = DriveType.CDRom AndAlso aDrive.IsReady = TRUE Then

                    If aDrive.VolumeLabel = aTitleName Then

                        Return TRUE

                    End If

                End If

            Next

        Catch ex As Exception

        End Try

        Return FALSE

    End Function

#End Region

End Class
