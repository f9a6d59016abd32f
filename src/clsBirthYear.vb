' Downloads a web page of names with birth years and builds a sorted map from each name to every
' year found for it.
Imports System.IO
Imports System.Net

Public Class clsBirthYear
    ''' <summary>
    ''' Shared so ExtractName can add to it. GetBirthyearList replaces it with a new list on each
    ''' call.
    ''' </summary>
    Private Shared m_ByList As SortedList(Of String, List(Of String))
    Private Const m_cURL As String = "http://birthyears.example/BY.html"

    Public Shared Function GetBirthyearList() As SortedList(Of String, List(Of String))
        Try
            Dim HttpWebRequest As WebRequest = WebRequest.Create(m_cURL)
            Dim HttpWebResponse As WebResponse = HttpWebRequest.GetResponse()
            Dim ResponseStream As Stream = HttpWebResponse.GetResponseStream()
            Dim strReader As New StreamReader(ResponseStream)
            m_ByList = New SortedList(Of String, List(Of String))
            Dim sRecord As String = strReader.ReadLine
            While sRecord IsNot Nothing
                ' Only lines ending in ")<br>" are parsed. For example, "Some Name (1970)<br>"
                ' adds year "1970" under key "Some Name".
                If sRecord.EndsWith(")<br>") Then ExtractName(sRecord)
                sRecord = strReader.ReadLine
            End While
            HttpWebResponse.Close()
            Return m_ByList
        Catch ex As Exception
            clsError.ShowError(ex)
            Return Nothing
        End Try
    End Function

    Private Shared Sub ExtractName(ByVal record As String)
        Try
            ' The name is the trimmed text before the first "(", and the year is the first four
            ' characters after it. A line lacking those throws; the error is shown for that line
            ' and the loop goes on.
            Dim Name As String = record.Split("(")(0).Trim
            Dim By As String = record.Split("(")(1).Substring(0, 4)
            ' A repeated name appends its year to the existing list, so one name can carry several
            ' years.
            If Not m_ByList.ContainsKey(Name) Then
                Dim nlst As New List(Of String)
                nlst.Add(By)
                m_ByList.Add(Name, nlst)
            Else
                Dim lst As List(Of String) = m_ByList(Name)
                lst.Add(By)
                m_ByList(Name) = lst
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
