' Routes exceptions to a modal error window, moving the call onto the WPF dispatcher thread when
' needed.
Imports System.Threading

Public Class clsError

    Public Delegate Sub ErrorDelegate(ByVal ex As Exception)

    Friend Shared Sub ShowError(ByVal ex As Exception)
        If (Thread.CurrentThread Is Application.Current.Dispatcher.Thread) Then
            DisplayError(ex)
        Else
            Dim d As ErrorDelegate = AddressOf DisplayError
            ' Invoke is synchronous, so a background caller waits here until the user closes the
            ' dialog.
            Application.Current.Dispatcher.Invoke(d, ex)
        End If
        Return
    End Sub

    Friend Shared Sub ShowError(ByVal Message As String)
        ShowError(New ApplicationException(vbLf & Message))
        Return
    End Sub

    Private Shared Sub DisplayError(ByVal ex As Exception)
        Dim ew As New winError(ex)
        ew.ShowDialog()
    End Sub

End Class
