' Dialog for two opacity sliders that hold percentages, exposed to callers as fractions by
' dividing or multiplying by 100. Any slider change shows its rounded value in a text box and
' raises OpacityChanged with the fraction for a live preview. OK and Cancel set DialogResult to
' close the dialog.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls

Public Class winSettings

    Public Event OpacityChanged(ByVal Value As Double)
    ''' <summary>
    ''' Setting 0.75 moves the slider to 75, which raises ValueChanged and so OpacityChanged;
    ''' reading back gives 75 / 100 = 0.75.
    ''' </summary>
    Public Property OpacitySetting() As Double
        Get
            Return sldOpacity.Value / 100
        End Get
        Set(value As Double)
            sldOpacity.Value = value * 100
        End Set
    End Property
    Public Property OpacityOverSetting() As Double
        Get
            Return sldOpacityOver.Value / 100
        End Get
        Set(value As Double)
            sldOpacityOver.Value = value * 100
        End Set
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Me.DialogResult = True
    End Sub

    Private Sub sldOpacity_GotFocus(sender As Object, e As RoutedEventArgs) Handles sldOpacity.GotFocus
        ' Re-raises OpacityChanged with this slider's current value when it gets focus; the
        ' handler ignores its event args, so passing Nothing works.
        sldOpacity_ValueChanged(sldOpacity, Nothing)
    End Sub
    Private Sub sldOpacity_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldOpacity.ValueChanged
        Try
            txtOpacity.Text = CInt(sldOpacity.Value).ToString
            RaiseEvent OpacityChanged(sldOpacity.Value / 100)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
    Private Sub sldOpacityOver_GotFocus(sender As Object, e As RoutedEventArgs) Handles sldOpacityOver.GotFocus
        sldOpacityOver_ValueChanged(sldOpacityOver, Nothing)
    End Sub
    Private Sub sldOpacityOver_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles sldOpacityOver.ValueChanged
        Try
            txtOpacityOver.Text = CInt(sldOpacityOver.Value).ToString
            ' Both sliders raise the same event, so listeners cannot tell which one changed.
            RaiseEvent OpacityChanged(sldOpacityOver.Value / 100)

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
