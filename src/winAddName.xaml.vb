' Implements a modal dialog that turns one typed name into a parsed name for cast or crew.
' Pressing Enter in the text box hands the text to the NameParser control and enables OK. OK
' copies NameParser.ParsedName into m_ParsedName and closes with DialogResult True. The caller
' creates the window with the cast or crew flag, shows it as a dialog, and reads GetParsedName
' after a True result.
Imports System.Windows
Imports System.Windows.Controls
Public Class winAddName

    ''' <summary>
    ''' True keeps the title from the XAML; False switches the title to the crew member prompt.
    ''' </summary>
    Private ReadOnly m_IsCast As Boolean
    Private m_ParsedName As ucNameParser.s_ParsedName

    Public Sub New(ByVal IsCast As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_IsCast = IsCast

    End Sub

    ''' <summary>
    ''' Returns the default structure unless OK was clicked.
    ''' </summary>
    Public Function GetParsedName() As ucNameParser.s_ParsedName
        Return m_ParsedName
    End Function

    Private Sub txtInput_KeyUp(sender As Object, e As Input.KeyEventArgs) Handles txtInput.KeyUp
        Try

            ' The text is parsed only on Enter, so edits made after that are not picked up until
            ' Enter is pressed again.
            If e.Key = Input.Key.Enter Then
                NameParser.NameToParse = txtInput.Text
                btnOk.IsEnabled = True
                ' Set on key-up, so the next Enter press, not this one, clicks OK.
                btnOk.IsDefault = True
            End If

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winAddName_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            If Not m_IsCast Then
                Me.Title = "Enter new crew member name"
            End If

            txtInput.Focus()

        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click

        m_ParsedName = NameParser.ParsedName

        Me.DialogResult = True
    End Sub

    Private Sub txtInput_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtInput.TextChanged
        Try
            ' Any edit stops Enter from confirming the dialog, so the next Enter parses the new
            ' text first; OK itself stays enabled.
            btnOk.IsDefault = False
        Catch ex As System.Exception
            clsError.ShowError(ex)
        End Try
    End Sub

End Class
