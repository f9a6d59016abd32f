' Writes the cast and crew collections as XML files in the user's temp folder, and can later read
' them back, check for them or delete them. A caller assigns the collections through the
' write-only properties and calls BackupCast or BackupCrew to save them. After Restore, the caller
' reads the loaded XmlDocuments through CastDocument and CrewDocument.
Imports System.Collections.ObjectModel
Imports System.IO

Public Class clsBackup
    Private m_CastBackup As New ObservableCollection(Of clsCast)
    Private m_CrewBackup As New ObservableCollection(Of clsCrew)

    ''' <summary>
    ''' GetTempPath ends with a directory separator, so plain concatenation gives a file directly
    ''' inside the temp folder. The names are fixed, so every instance reads and writes the same two
    ''' files.
    ''' </summary>
    Private m_CastBackupName As String = Path.GetTempPath() & "CastBackup.xml"
    Private m_CrewBackupName As String = Path.GetTempPath() & "CrewBackup.xml"

    Private m_CastDocument As System.Xml.XmlDocument
    Private m_CrewDocument As System.Xml.XmlDocument

    ''' <summary>
    ''' Replaces the collection reference rather than copying items. The next BackupCast serializes
    ''' whatever this collection holds at that moment.
    ''' </summary>
    Public WriteOnly Property CastBackup As ObservableCollection(Of clsCast)
        Set(value As ObservableCollection(Of clsCast))
            m_CastBackup = value
        End Set
    End Property

    Public WriteOnly Property CrewBackup As ObservableCollection(Of clsCrew)
        Set(value As ObservableCollection(Of clsCrew))
            m_CrewBackup = value
        End Set
    End Property

    Public ReadOnly Property CastDocument As System.Xml.XmlDocument
        Get
            Return m_CastDocument
        End Get
    End Property

    Public ReadOnly Property CrewDocument As System.Xml.XmlDocument
        Get
            Return m_CrewDocument
        End Get
    End Property

    Public Sub BackupCast(ByVal Title As String)
        Try
            Dim doc As System.Xml.XmlDocument = clsXml.CastToDoc(m_CastBackup, Title, False)
            doc.Save(m_CastBackupName)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Public Sub BackupCrew(ByVal Title As String)
        Try
            Dim doc As System.Xml.XmlDocument = clsXml.CrewToDoc(m_CrewBackup, Title, False)
            doc.Save(m_CrewBackupName)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A document is loaded only if its file exists. Otherwise the property keeps its earlier
    ''' value, which is Nothing on a fresh instance.
    ''' </summary>
    Public Sub Restore()
        Try
            If File.Exists(m_CastBackupName) Then
                m_CastDocument = New System.Xml.XmlDocument
                m_CastDocument.Load(m_CastBackupName)
            End If
            If File.Exists(m_CrewBackupName) Then
                m_CrewDocument = New System.Xml.XmlDocument
                m_CrewDocument.Load(m_CrewBackupName)
            End If
        Catch ex As Exception
           clsError.ShowError(ex)
        End Try

    End Sub

    Public Sub DeleteBackup()
        Try
            If File.Exists(m_CastBackupName) Then File.Delete(m_CastBackupName)
            If File.Exists(m_CrewBackupName) Then File.Delete(m_CrewBackupName)
        Catch ex As Exception
           clsError.ShowError(ex)
        End Try

    End Sub

    ''' <summary>
    ''' True when either backup file is present. If File.Exists throws, the error is shown and the
    ''' function ends without a Return, which yields False.
    ''' </summary>
    Public Function StartupCheck() As Boolean
        Try
            Return File.Exists(m_CastBackupName) OrElse File.Exists(m_CrewBackupName)
        Catch ex As Exception
           clsError.ShowError(ex)
        End Try

    End Function
End Class
