' Stand-in for the XDMessaging library, which no registry here serves. It holds only what
' MainWindow calls. Each registered channel is a folder under the user's temp folder
' (XDMessaging\<channel>). A sending program writes one message as a text file elsewhere and moves
' it into that folder; the listener reads it, deletes it and raises MessageReceived on the thread
' that created the listener.
Imports System.IO
Imports System.Threading
Imports XDMessaging.Entities.Listeners

Public Enum XDTransportMode
    HighPerformanceUI
End Enum

Public Class XDMessagingClient
    Public ReadOnly Property Listeners As New XDListeners

    ''' <summary>
    ''' The folder that receives the messages of a channel.
    ''' </summary>
    Public Shared Function ChannelFolder(ChannelName As String) As String
        Return Path.Combine(Path.GetTempPath(), "XDMessaging", ChannelName)
    End Function
End Class

Public Class XDListeners
    ''' <summary>
    ''' Every mode gets the folder transport.
    ''' </summary>
    Public Function GetListenerForMode(Mode As XDTransportMode) As IXDListener
        Return New FolderListener
    End Function
End Class

Public Class DataGram
    Public Sub New(Channel As String, Message As String)
        Me.Channel = Channel
        Me.Message = Message
    End Sub

    Public ReadOnly Property Channel As String
    Public ReadOnly Property Message As String
End Class

Public Class XDMessageEventArgs
    Inherits EventArgs

    Public Sub New(DataGram As DataGram)
        Me.DataGram = DataGram
    End Sub

    Public ReadOnly Property DataGram As DataGram
End Class

Namespace Entities.Listeners
    Public Interface IXDListener
        Event MessageReceived(sender As Object, e As XDMessageEventArgs)
        Sub RegisterChannel(ChannelName As String)
    End Interface

    ''' <summary>
    ''' Looks into each registered channel folder every 200 ms, oldest message first.
    ''' </summary>
    Friend Class FolderListener
        Implements IXDListener

        Public Event MessageReceived(sender As Object, e As XDMessageEventArgs) Implements IXDListener.MessageReceived

        Private ReadOnly m_Context As SynchronizationContext = SynchronizationContext.Current
        Private ReadOnly m_Channels As New List(Of String)
        Private ReadOnly m_Timer As Timer

        Public Sub New()
            m_Timer = New Timer(AddressOf Poll, Nothing, 200, Timeout.Infinite)
        End Sub

        Public Sub RegisterChannel(ChannelName As String) Implements IXDListener.RegisterChannel
            Directory.CreateDirectory(XDMessagingClient.ChannelFolder(ChannelName))
            SyncLock m_Channels
                m_Channels.Add(ChannelName)
            End SyncLock
        End Sub

        Private Sub Poll(State As Object)
            Try
                Dim Channels As String()
                SyncLock m_Channels
                    Channels = m_Channels.ToArray
                End SyncLock
                For Each Channel As String In Channels
                    Dim Files = Directory.GetFiles(XDMessagingClient.ChannelFolder(Channel)).OrderBy(Function(f) File.GetLastWriteTimeUtc(f))
                    For Each FileName As String In Files
                        Dim Message As String = File.ReadAllText(FileName)
                        File.Delete(FileName)
                        Dim e As New XDMessageEventArgs(New DataGram(Channel, Message))
                        If m_Context Is Nothing Then
                            RaiseEvent MessageReceived(Me, e)
                        Else
                            m_Context.Send(Sub() RaiseEvent MessageReceived(Me, e), Nothing)
                        End If
                    Next
                Next
            Catch ex As IOException
                ' A file still held by its sender is read on a later look.
            Finally
                m_Timer.Change(200, Timeout.Infinite)
            End Try
        End Sub
    End Class
End Namespace
