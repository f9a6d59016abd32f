Public Class winTrace

    ''' <summary>
    ''' Appends one line to the list and shows it.
    ''' </summary>
    Public Sub Trace(Data As String)
        Try
            lstTrace.Items.Add(Data)
            lstTrace.ScrollIntoView(Data)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
