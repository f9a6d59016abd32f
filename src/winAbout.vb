Imports System.IO
Imports System.Reflection
Imports System.Windows
Public Class winAbout

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub hlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs) Handles hlink.RequestNavigate
        Try
            ' Opens the link's absolute URI with the system's default handler; Handled is set only
            ' when the start succeeds.
            System.Diagnostics.Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
            e.Handled = True

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAbout_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            ' The build date is the last-write time of the running assembly's file on disk.
            Dim dBuildDate As DateTime = New FileInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).LastWriteTime

            txtProgram.Text = My.Application.Info.ProductName
            txtVersion.Text = String.Format(
                    "Version {0}.{1}.{2} {3}",
                    My.Application.Info.Version.Major,
                    My.Application.Info.Version.Minor,
                    My.Application.Info.Version.Build,
                    dBuildDate.ToShortDateString)
            txtCopyright.Text = My.Application.Info.Copyright

            Dim sVersion As String = clsUpdate.CheckUpdate

            ' An empty string from CheckUpdate means no newer version, so the "current" border
            ' shows; otherwise the string is the new version number.
            If sVersion = String.Empty Then
                brdCurrent.Visibility = Visibility.Visible
            Else
                brdNewVersion.Visibility = Visibility.Visible
                txtNewVer.Text = String.Format("Version {0} is available.", sVersion)
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
