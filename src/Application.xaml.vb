Class Application

    ''' <summary>
    ''' The program's assembly details, read as My.Application.Info.
    ''' </summary>
    Public ReadOnly Property Info As New ApplicationServices.AssemblyInfo(GetType(Application).Assembly)

    Private Sub Application_SessionEnding(sender As Object, e As SessionEndingCancelEventArgs) Handles Me.SessionEnding
        ' Windows is ending the session, so MainWindow_Closing keeps the backup.
        clsCommon.SessionEnding = True
    End Sub

End Class
