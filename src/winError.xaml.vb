' Error-report window that shows the program name, version, local time, OS and a trimmed exception
' text, and can pass these details to the default mail client. The constructor stores the
' exception; Loaded fills every field from it and from application and computer info. The email
' handler builds a mailto URI from the displayed text fields, not from the exception. Both OK and
' the email action close the window.
Imports System.Text
Imports System.Windows

Public Class winError
    Private m_Ex As Exception

    Public Sub New(ex As Exception)
        Me.InitializeComponent()
        Me.m_Ex = ex
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    Private Sub winError_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim AppInfo = My.Application.Info
        Me.txtProgram.Text = AppInfo.ProductName
        ' Shows Major.Minor.Build; the revision number is dropped.
        Me.txtVersion.Text = $"{AppInfo.Version.Major}.{AppInfo.Version.Minor}.{AppInfo.Version.Build}"
        Me.txtTime.Text = Now.ToShortDateString & " " & Now.ToLongTimeString
        Me.txtOS.Text = My.Computer.Info.OSFullName
        Me.txtError.Text = FilterErrorText(m_Ex.ToString)
    End Sub

    Private Function FilterErrorText(ErrorText As String) As String
        Dim Lines = ErrorText.Split(
            New Char() {ControlChars.Cr}
                     )

        Dim sb = New Text.StringBuilder
        sb.Append(Lines(0))
        For Each Line In Lines
            If Line.Contains(".vb:") Then
                sb.Append(Line)
            End If
        Next
        Return sb.ToString
    End Function

    Private Sub btnEmail_Click(sender As Object, e As RoutedEventArgs) Handles btnEmail.Click
        Try
            Dim recipient = "errorreports@mailhost.example"
            Dim subject = $"Error in {Me.txtProgram.Text}"
            ' %0D%0A is the URL-encoded line break for a mailto body; the error text keeps only LFs.
            Dim body = $"{Me.txtProgram.Text} ver. {Me.txtVersion.Text}%0D%0ATime: {Me.txtTime.Text}%0D%0AOS: {Me.txtOS.Text}%0D%0A%0D%0A{Uri.EscapeDataString(Me.txtError.Text.Replace(ControlChars.Lf, ControlChars.CrLf))}"
            ' Opens the user's default mail handler with the prepared message; any failure shows a
            ' message, and Finally closes the window in both cases.
            System.Diagnostics.Process.Start($"mailto:{recipient}?subject={subject}&body={body}")
        Catch ex As Exception
            MessageBox.Show("Unable to create email")
        Finally
            Me.Close()
        End Try
    End Sub
End Class
