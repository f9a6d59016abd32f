''' <summary>
''' Edits clsSettings.ShortCuts, one letter per box in the order of clsSettings.ShortCutArray.
''' </summary>
Public Class winShortCut

    Private ReadOnly Property Boxes As TextBox()
        Get
            Return {txtAddMember, txtAddDivider, txtHideWindow, txtToggle, txtPaste, txtCheckCast}
        End Get
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' Upper case, since CheckKey compares the letters with key names.
            clsSettings.ShortCuts = String.Concat(Boxes.Select(Function(b) b.Text)).ToUpper
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.DialogResult = True
    End Sub

    Private Sub txtShortCut_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtAddMember.TextChanged, txtAddDivider.TextChanged,
            txtHideWindow.TextChanged, txtToggle.TextChanged, txtPaste.TextChanged, txtCheckCast.TextChanged
        Try
            ' An empty box would shift the letters after it, so OK needs all six.
            btnOK.IsEnabled = Boxes.All(Function(b) b.Text.Length = 1)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winShortCut_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            For i As Integer = 0 To Math.Min(clsSettings.ShortCuts.Length, Boxes.Length) - 1
                Boxes(i).Text = clsSettings.ShortCuts.Substring(i, 1)
            Next
            btnOK.IsEnabled = Boxes.All(Function(b) b.Text.Length = 1)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
