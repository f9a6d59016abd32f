' Dialog editing six boolean options held in clsSettings: Loaded copies the stored values into the
' check boxes, OK writes them back, and Cancel closes without writing anything.
Option Explicit On
Option Strict On

Imports System.Windows

Public Class winSettings2

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' IsChecked is nullable; if a write throws, the error is shown, the remaining settings
            ' keep their old values, and the dialog still closes with True.
            clsSettings.CopyChecked = chkCopy.IsChecked.Value
            clsSettings.MoveChecked = chkMove.IsChecked.Value
            clsSettings.UseAsCredited = chkCred.IsChecked.Value
            clsSettings.AssistedParsing = chkAssisted.IsChecked.Value
            clsSettings.AsCreditedIfFixed = chkAsCreditedIfFixed.IsChecked.Value
            clsSettings.CheckBYs = chkBirthYear.IsChecked.Value

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.DialogResult = True
    End Sub
    Private Sub winSettings2_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Try
            ' Runs each time the dialog loads, so the boxes always open on the currently stored
            ' values.
            chkCopy.IsChecked = clsSettings.CopyChecked
            chkMove.IsChecked = clsSettings.MoveChecked
            chkCred.IsChecked = clsSettings.UseAsCredited
            chkAssisted.IsChecked = clsSettings.AssistedParsing
            chkAsCreditedIfFixed.IsChecked = clsSettings.AsCreditedIfFixed
            chkBirthYear.IsChecked = clsSettings.CheckBYs

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
