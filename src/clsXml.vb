Imports System.Collections.ObjectModel
Imports System.Xml

''' <summary>
''' Builds the cast and crew XML that the clipboard, the backup and the session files hold, in the
''' form that MainWindow reads back and the collection program takes.
''' </summary>
Public Class clsXml

    ''' <summary>
    ''' CastInformation with Title and Actors, one Actor or Divider per entry in list order.
    ''' </summary>
    Public Shared Function CastToDoc(Cast As ObservableCollection(Of clsCast), Title As String, OnlyChecked As Boolean) As XmlDocument
        Dim Doc As New XmlDocument
        Try
            Dim Actors As XmlElement = StartDoc(Doc, "CastInformation", Title, "Actors")
            For Each Member As clsCast In Cast
                If OnlyChecked AndAlso Not Member.IsChecked Then Continue For
                Dim Node As XmlElement
                If Member.Type = clsCommon.eItemType.Person Then
                    Node = Doc.CreateElement("Actor")
                    Node.SetAttribute("FirstName", Member.FirstName)
                    Node.SetAttribute("MiddleName", Member.MiddleName)
                    Node.SetAttribute("LastName", Member.LastName)
                    Node.SetAttribute("CreditedAs", Member.CreditedName)
                    Node.SetAttribute("BirthYear", Member.BirthYear.ToString)
                    Node.SetAttribute("Role", Member.Role)
                    Node.SetAttribute("Voice", Member.Voice.ToString)
                    Node.SetAttribute("Uncredited", Member.Uncredited.ToString)
                    Node.SetAttribute("Puppeteer", Member.Puppeteer.ToString)
                Else
                    Node = DividerNode(Doc, Member.FirstName, Member.Type)
                End If
                Node.SetAttribute("IsChecked", Member.IsChecked.ToString)
                Actors.AppendChild(Node)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Doc
    End Function

    ''' <summary>
    ''' CrewInformation with Title and Credits, one Credit or Divider per entry in list order. Group
    ''' and end dividers carry their CreditType.
    ''' </summary>
    Public Shared Function CrewToDoc(Crew As ObservableCollection(Of clsCrew), Title As String, OnlyChecked As Boolean) As XmlDocument
        Dim Doc As New XmlDocument
        Try
            Dim Credits As XmlElement = StartDoc(Doc, "CrewInformation", Title, "Credits")
            For Each Member As clsCrew In Crew
                If OnlyChecked AndAlso Not Member.IsChecked Then Continue For
                Dim Node As XmlElement
                If Member.Type = clsCommon.eItemType.Person Then
                    Node = Doc.CreateElement("Credit")
                    Node.SetAttribute("FirstName", Member.FirstName)
                    Node.SetAttribute("MiddleName", Member.MiddleName)
                    Node.SetAttribute("LastName", Member.LastName)
                    Node.SetAttribute("CreditedAs", Member.CreditedName)
                    Node.SetAttribute("BirthYear", Member.BirthYear.ToString)
                    Node.SetAttribute("CreditType", Member.CreditType)
                    Node.SetAttribute("CreditSubtype", Member.CreditSubtype)
                    Node.SetAttribute("CustomRole", Member.CustomRole)
                Else
                    Node = DividerNode(Doc, Member.FirstName, Member.Type)
                    If Member.Type <> clsCommon.eItemType.EpisodeDivider Then Node.SetAttribute("CreditType", Member.CreditType)
                End If
                Node.SetAttribute("IsChecked", Member.IsChecked.ToString)
                Credits.AppendChild(Node)
            Next
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Doc
    End Function

    ''' <summary>
    ''' Adds the root with its Title and returns the empty list element.
    ''' </summary>
    Private Shared Function StartDoc(Doc As XmlDocument, RootName As String, Title As String, ListName As String) As XmlElement
        Dim Root As XmlNode = Doc.AppendChild(Doc.CreateElement(RootName))
        Root.AppendChild(Doc.CreateElement("Title")).InnerText = Title
        Return DirectCast(Root.AppendChild(Doc.CreateElement(ListName)), XmlElement)
    End Function

    ''' <summary>
    ''' The caption stands in FirstName; Type is "Group", "Episode" or "EndDiv".
    ''' </summary>
    Private Shared Function DividerNode(Doc As XmlDocument, Caption As String, Type As clsCommon.eItemType) As XmlElement
        Dim Node As XmlElement = Doc.CreateElement("Divider")
        Node.SetAttribute("Caption", Caption)
        Select Case Type
            Case clsCommon.eItemType.GroupDivider
                Node.SetAttribute("Type", "Group")
            Case clsCommon.eItemType.EpisodeDivider
                Node.SetAttribute("Type", "Episode")
            Case Else
                Node.SetAttribute("Type", "EndDiv")
        End Select
        Return Node
    End Function

End Class
