Imports WebServer

' Settings and ByList are Shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts from the settings' defaults and no birth-year list.
''' </summary>
Public MustInherit Class SharedState
    Public Sub New()
        clsSettings.UseAsCredited = False
        clsSettings.AsCreditedIfFixed = False
        clsCommon.ByList = Nothing
    End Sub

    ''' <summary>
    ''' Serves one file through the stubs/ web server and points the program's requests at it.
    ''' </summary>
    Protected Shared Sub Serve(Host As String, FileName As String, Text As String)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(IO.Path.Combine(Folder, Host))
        IO.File.WriteAllText(IO.Path.Combine(Folder, Host, FileName), Text)
        Dim Server As New ProxyServer(Folder, 0)
        Server.Start()
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("127.0.0.1", Server.Port)
    End Sub
End Class
