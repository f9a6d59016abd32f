' Asks an update server whether a newer version of a program is published. Each CheckUpdate
' overload reduces its input to a name and a Major.Minor.Build string, and ends in the first
' overload. That overload downloads the version list into dict through BuildDictionary and
' compares the numbers with NewExists. An empty string means no update, no network or any failure;
' otherwise the newer version text is returned.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Reflection

Public Class clsUpdate
    Private Shared dict As Dictionary(Of String, String)
    Private Const VersionFile As String = "http://updates.example/Versions.txt"

    Public Shared Function CheckUpdate(ByVal ProgName As String, ByVal CurrentVersion As String) As String
        Try
            'Check for internet connection
            If Not NetworkInterface.GetIsNetworkAvailable() Then Return String.Empty
            'Check if dictionary was maybe build
            If Not BuildDictionary() Then Return String.Empty
            'Check if Programname exists
            If Not dict.ContainsKey(ProgName) Then Return String.Empty
            'Check if version is different
            If dict(ProgName) = CurrentVersion Then Return String.Empty
            ' Reached only when the published text differs from the current one. NewExists then
            ' rejects older versions, so 2.0.0 installed against 1.9.9 published yields an empty
            ' string.
            Dim NewVersion As String = dict(ProgName)
            'Check if a newer version exists
            If Not NewExists(ProgName, CurrentVersion) Then Return String.Empty
            Return NewVersion
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    Public Shared Function CheckUpdate(ByVal assembly As Assembly) As String
        Dim afn() As String = assembly.FullName.Split(","c)
        Dim ProgName As String = afn(0)
        Dim vers() As String = afn(1).Split("="c)(1).Split("."c)
        Dim CurrentVersion As String = String.Join(".", vers(0), vers(1), vers(2))
        Return CheckUpdate(ProgName, CurrentVersion)
    End Function

    Public Shared Function CheckUpdate() As String
        Dim ver As System.Version = My.Application.Info.Version
        Dim CurrentVersion As String = String.Format("{0}.{1}.{2}", ver.Major, ver.Minor, ver.Build)
        ' Uses the product name, not the assembly name, as the lookup key.
        Return CheckUpdate(My.Application.Info.ProductName, CurrentVersion)
    End Function

    ''' <summary>
    ''' Rebuilds dict from scratch on every call. Each line is split on whitespace, and only lines
    ''' with exactly two tokens, name and version, are kept. The result is True once at least one
    ''' pair is stored. A failed download returns False without showing an error. A duplicate name
    ''' makes Add throw; the error is shown and whatever result was reached is returned.
    ''' </summary>
    Private Shared Function BuildDictionary() As Boolean
        Dim result As Boolean = False
        Try
            dict = New Dictionary(Of String, String)
            Dim wb As New WebClient
            Dim strm As Stream
            'Get the versions file from the server
            Try
                wb.Headers.Add("User-Agent: Other")
                strm = wb.OpenRead(VersionFile)
            Catch ex As Exception
                Return False
            End Try
            Dim reader As New StreamReader(strm)
            While reader.Peek >= 0
                'Fill the dictionary with the values in the file
                Dim sRecord() As String = reader.ReadLine.Split
                If sRecord.Count = 2 Then
                    dict.Add(sRecord(0), sRecord(1))
                    result = True
                End If
            End While
            reader.Close()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Compares major, minor and build as integers, so current 1.2.3 against published 1.10.0
    ''' returns True, where a text comparison would put "10" before "2". Identical numbers fall
    ''' through to False.
    ''' </summary>
    Private Shared Function NewExists(ByVal ProgName As String, ByVal CurrentVersion As String) As Boolean
        Try
            Dim curr() As String = CurrentVersion.Split(".")
            Dim dictVerArr() As String = dict(ProgName).Split(".")
            'Current Major > Dict Major
            If CInt(curr(0)) > CInt(dictVerArr(0)) Then Return False
            'Current Major < Dict Major
            If CInt(curr(0)) < CInt(dictVerArr(0)) Then Return True
            'Current Minor > Dict Minor
            If CInt(curr(1)) > CInt(dictVerArr(1)) Then Return False
            'Current Minor < Dict Minor
            If CInt(curr(1)) < CInt(dictVerArr(1)) Then Return True
            'Current Build > Dict Build
            If CInt(curr(2)) > CInt(dictVerArr(2)) Then Return False
            'Current Build < Dict Build
            If CInt(curr(2)) < CInt(dictVerArr(2)) Then Return True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        'They are the same
        Return False
    End Function

End Class
