Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Shared values and helpers that the lists and windows use.
''' </summary>
Public Class clsCommon

    Public Enum eItemType
        None = 0
        Person = 1
        GroupDivider = 2
        EpisodeDivider = 3
        EndDivider = 4
    End Enum

    ''' <summary>
    ''' Birth years by name, filled from clsBirthYear.GetBirthyearList.
    ''' </summary>
    Public Shared ByList As SortedList(Of String, List(Of String))
    ''' <summary>
    ''' Set when Windows ends the session, so the backup is kept.
    ''' </summary>
    Public Shared SessionEnding As Boolean = False

    ''' <summary>
    ''' Raised with True when the application is activated and False when it is deactivated.
    ''' </summary>
    Public Event ActiveChanged(active As Boolean)

    Public Sub New()
        Try
            AddHandler Application.Current.Activated, Sub() RaiseEvent ActiveChanged(True)
            AddHandler Application.Current.Deactivated, Sub() RaiseEvent ActiveChanged(False)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The years listed for Name, or Nothing when there is no list or the name is not in it.
    ''' </summary>
    Public Shared Function GetBYs(Name As String) As List(Of String)
        Try
            If ByList IsNot Nothing AndAlso ByList.ContainsKey(Name) Then
                Return ByList(Name)
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Drops every character that XML 1.0 does not allow, written raw or as a character reference
    ''' such as "&amp;#x1;", which is how XmlDocument writes them.
    ''' </summary>
    Public Shared Function PurgeUnsupportedCharacters(Xml As String) As String
        Try
            Xml = Regex.Replace(Xml, "&#x([0-9A-Fa-f]+);|&#([0-9]+);",
                                Function(m) If(IsXmlChar(If(m.Groups(1).Success, Convert.ToInt32(m.Groups(1).Value, 16), CInt(m.Groups(2).Value))), m.Value, String.Empty))
            Dim Result As New StringBuilder
            Dim i As Integer = 0
            While i < Xml.Length
                ' A surrogate pair is one allowed character above U+FFFF; a lone surrogate is dropped.
                If Char.IsSurrogatePair(Xml, i) Then
                    Result.Append(Xml, i, 2)
                    i += 2
                Else
                    If IsXmlChar(AscW(Xml(i))) Then Result.Append(Xml(i))
                    i += 1
                End If
            End While
            Return Result.ToString
        Catch ex As Exception
            clsError.ShowError(ex)
            Return Xml
        End Try
    End Function

    Private Shared Function IsXmlChar(Code As Integer) As Boolean
        Return Code = &H9 OrElse Code = &HA OrElse Code = &HD OrElse (Code >= &H20 AndAlso Code <= &HD7FF) OrElse
               (Code >= &HE000 AndAlso Code <= &HFFFD) OrElse (Code >= &H10000 AndAlso Code <= &H10FFFF)
    End Function

End Class
