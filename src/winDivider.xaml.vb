' A modal dialog for choosing one of three divider kinds (group, episode or end), entering a
' caption and, outside cast mode, picking a crew category. The caller builds it with the cast
' flag, may preset Caption, CrewCategory and DividerType, and reads them back after OK sets
' DialogResult to true. The three radio-button Checked handlers record the chosen type and set up
' the UI: category panel visibility, whether the caption is editable and whether OK is enabled.
' The cast flag is fixed at construction and keeps the category panel hidden in every handler that
' could show it.
Imports System.Windows

Public Class winDivider
    ''' <summary>
    ''' Set only by the Checked handlers and stays None until one runs, which Loaded uses to tell
    ''' that the caller set no type.
    ''' </summary>
    Private m_DividerType As clsCommon.eItemType
    Private ReadOnly m_IsCast As Boolean

    Public Sub New(IsCast As Boolean)
        ' Must run before anything else so the named controls exist.
        Me.InitializeComponent()
        Me.m_IsCast = IsCast
    End Sub

    Public Property Caption() As String
        Get
            Return Me.txtCaption.Text
        End Get
        Set
            Me.txtCaption.Text = Value
        End Set
    End Property

    Public Property CrewCategory As String
        Get
            ' Returns the display text of the selected ComboBoxItem, the same text the setter
            ' matches against.
            Return DirectCast(Me.cbCategory.SelectedItem, Controls.ComboBoxItem).Content.ToString
        End Get
        Set
            ' Selects the first item whose content text equals Value exactly; with no match the
            ' current selection is left unchanged.
            Try
                For i = 0 To Me.cbCategory.Items.Count() - 1
                    If DirectCast(Me.cbCategory.Items(i), Controls.ComboBoxItem).Content.ToString = Value Then
                        Me.cbCategory.SelectedIndex = i
                        Exit For
                    End If
                Next
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Set
    End Property

    Public Property DividerType() As clsCommon.eItemType
        Get
            Return Me.m_DividerType
        End Get
        Set
            Try

                ' Each handler is also called directly because setting IsChecked on a button that
                ' is already checked raises no Checked event, so the UI would not refresh; when
                ' the event does fire, the handler just runs twice with the same result.
                Select Case Value
                    Case clsCommon.eItemType.GroupDivider
                        Me.rbGroup.IsChecked = True  ' The others will all be triggered in the Checked event
                        Me.rbGroup_Checked(Nothing, Nothing)
                    Case clsCommon.eItemType.EpisodeDivider
                        Me.rbEpisode.IsChecked = True
                        Me.rbEpisode_Checked(Nothing, Nothing)
                    Case clsCommon.eItemType.EndDivider
                        Me.rbEnd.IsChecked = True
                        Me.rbEnd_Checked(Nothing, Nothing)
                End Select
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Set
    End Property

    Public ReadOnly Property IsCast() As Boolean
        Get
            Return Me.m_IsCast
        End Get
    End Property

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Try
            Me.DialogResult = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click
        Try
            Me.DialogResult = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbEnd_Checked(sender As Object, e As RoutedEventArgs) Handles rbEnd.Checked
        Try
            If Not Me.m_IsCast Then Me.dpCategory.Visibility = Visibility.Visible
            Me.m_DividerType = clsCommon.eItemType.EndDivider
            ' Clearing the text raises TextChanged, which disables OK, so OK is re-enabled
            ' afterwards; swapping these two steps would leave an end divider impossible to
            ' confirm.
            Me.txtCaption.Text = String.Empty
            Me.btnOk.IsEnabled = True
            Me.txtCaption.IsEnabled = False
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbEpisode_Checked(sender As Object, e As RoutedEventArgs) Handles rbEpisode.Checked
        Try
            ' Episode dividers never show the category, whatever the cast mode.
            Me.dpCategory.Visibility = Visibility.Collapsed
            Me.m_DividerType = clsCommon.eItemType.EpisodeDivider
            ' OK needs at least one non-blank character, so a caption of "  " keeps it disabled.
            Me.btnOk.IsEnabled = (Me.txtCaption.Text.Trim <> String.Empty)
            Me.txtCaption.IsEnabled = True
            Me.txtCaption.Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub rbGroup_Checked(sender As Object, e As RoutedEventArgs) Handles rbGroup.Checked
        Try
            If Not Me.m_IsCast Then Me.dpCategory.Visibility = Visibility.Visible
            Me.m_DividerType = clsCommon.eItemType.GroupDivider
            Me.btnOk.IsEnabled = (Me.txtCaption.Text.Trim <> String.Empty)
            Me.txtCaption.IsEnabled = True
            Me.txtCaption.Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtCaption_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtCaption.TextChanged
        Try
            ' Same rule as the Group and Episode handlers; while End is chosen the caption box is
            ' disabled, so typing cannot change this.
            Me.btnOk.IsEnabled = (Me.txtCaption.Text.Trim <> String.Empty)
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winDivider_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Hides the panel up front in cast mode; the Group and End handlers skip showing it,
            ' so it stays hidden.
            If Me.m_IsCast Then Me.dpCategory.Visibility = Visibility.Collapsed
            ' Group is the default choice when the caller has set no type.
            If Me.m_DividerType = clsCommon.eItemType.None Then Me.rbGroup.IsChecked = True
            Me.txtCaption.Focus()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
