' A WPF dialog that edits one cast record held in m_ObjCast, which is built blank, taken from an
' existing object, or seeded from a parsed first, middle and last name. On load, the record's
' fields fill the controls. OK copies them back through UpdateObject and closes with DialogResult
' True, while Cancel closes with False. When the shared lookup returns birth years for the
' formatted name, a combo box appears and OK stays disabled until a year matches, is picked, or
' Escape hides the list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Class winCastEdit

#Region "Declarations & Properties"

  ''' <summary>
  ''' True only from the blank and parsed-name constructors. It lets a blank first name disable OK,
  ''' so edits of an existing record skip that check.
  ''' </summary>
  Private ReadOnly m_NewCast As Boolean
  Private ReadOnly m_ObjCast As clsCast

  Public ReadOnly Property Cast As clsCast
    Get
      Return m_ObjCast
    End Get
  End Property

#End Region

#Region "Constructors"

  Public Sub New() ' New

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    m_NewCast = True
    m_ObjCast = New clsCast("", "", "", "", "", 0, False, False, False)
    ' A blank record starts with OK disabled until a non-blank first name is typed.
    Me.btnOk.IsEnabled = False

  End Sub ' New

  Public Sub New(objCast As clsCast)

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    m_ObjCast = objCast

  End Sub ' New

  Public Sub New(Cast As ucNameParser.s_ParsedName)

    ' This call is required by the designer.
    InitializeComponent()

    m_ObjCast = New clsCast(Cast.First, Cast.Middle, Cast.Last, "", "", 0, False, False, False)
    m_NewCast = True

  End Sub ' New

#End Region

#Region "Event Handlers"

  Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click

    Me.DialogResult = False

  End Sub ' btnCancel_Click

  Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs) Handles btnOk.Click

    Try

      UpdateObject()

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    ' Setting DialogResult closes the dialog, and the caller reads Cast afterwards.
    Me.DialogResult = True

  End Sub ' btnOk_Click

  Private Sub txtFirstName_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFirstName.TextChanged

    Try

      If m_NewCast Then
        Me.btnOk.IsEnabled = txtFirstName.Text.Trim() <> String.Empty
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub ' txtFirstName_TextChanged

  Private Sub UpdateObject()

    Try

      With m_ObjCast
        .FirstName = txtFirstName.Text
        .MiddleName = txtMiddleName.Text
        .LastName = txtLastName.Text
        .CreditedName = txtCreditedAS.Text
        ' Val reads only the leading number, so blank or non-numeric text becomes 0; CInt then
        ' rounds, e.g. "19.6" gives 20. The box takes four characters, so CInt cannot overflow.
        .BirthYear = CInt(Val(txtBirthYear.Text))
        ' The string copy holds "0" for an unknown year, which is the value the load handler tests
        ' for.
        .BirthYearString = .BirthYear.ToString
        .Role = TxtRole.Text
        .Voice = chkVoice.IsChecked.Value
        .Uncredited = chkUncredited.IsChecked.Value
        .Puppeteer = chkPuppeteer.IsChecked.Value
      End With

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub ' UpdateObject

  Private Sub winCastEdit_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    Try

      With m_ObjCast
        txtFirstName.Text = .FirstName
        txtMiddleName.Text = .MiddleName
        txtLastName.Text = .LastName
        txtCreditedAS.Text = .CreditedName
        txtBirthYear.Text = .BirthYear.ToString
        TxtRole.Text = .Role
        ' Each checkbox is only ever set to True here, so false fields leave whatever state the
        ' control already has.
        If .Voice Then chkVoice.IsChecked = True
        If .Uncredited Then chkUncredited.IsChecked = True
        If .Puppeteer Then chkPuppeteer.IsChecked = True
      End With

      ' The lookup is keyed by the name as "First Middle Last". A result of Nothing leaves the
      ' combo box hidden and OK as already set.
      Dim BirthYears As List(Of String) = clsCommon.GetBYs(FormatName())

      If BirthYears IsNot Nothing Then
        btnOk.IsEnabled = False
        For i As Integer = 0 To BirthYears.Count - 1
          Dim BY As String = BirthYears(i)
          cboBirthYear.Items.Add(BY)
          If BY = txtBirthYear.Text Then
            cboBirthYear.SelectedIndex = i
            btnOk.IsEnabled = True
          ElseIf m_ObjCast.BirthYearString = "0" AndAlso BY.Contains("?") Then
            cboBirthYear.SelectedIndex = i
            btnOk.IsEnabled = True
          End If
        Next

        cboBirthYear.Visibility = Visibility.Visible

      End If

      If txtFirstName.Text <> String.Empty Then
        txtBirthYear.Focus()
      Else
        txtFirstName.Focus()
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub ' winCastEdit_Loaded

  Private Sub cboBirthYear_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboBirthYear.SelectionChanged

    Try

      Dim SelectedBirthYear As String = cboBirthYear.SelectedValue.ToString()

      ' A "?" choice maps back to 0, the same value used when the year is stored as unknown.
      If SelectedBirthYear.Contains("?") Then
        txtBirthYear.Text = "0"
      Else
        txtBirthYear.Text = SelectedBirthYear
      End If

      btnOk.IsEnabled = True

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub ' cboBirthYear_SelectionChanged

  Private Sub winCastEdit_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp

    Try

      ' Escape dismisses the candidate list and enables OK, so the typed year can be kept without
      ' picking one.
      If e.Key = Key.Escape AndAlso cboBirthYear.Visibility = Visibility.Visible Then
        cboBirthYear.Visibility = Visibility.Collapsed
        btnOk.IsEnabled = True
      End If

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

  End Sub ' winCastEdit_KeyUp

#End Region

#Region "Functions & Subroutines"

  Private Function FormatName() As String

    Dim Name As String = String.Empty

    Try

      With m_ObjCast
        ' Replace collapses the double space left by a blank middle name: "Ann", "", "Lee" gives
        ' "Ann  Lee", which becomes "Ann Lee". It runs once, so a blank first name still leaves a
        ' leading space.
        Name = String.Format("{0} {1} {2}", .FirstName, .MiddleName, .LastName).Replace("  ", " ")
      End With ' m_ObjCast

    Catch ex As Exception
      clsError.ShowError(ex)
    End Try

    Return Name

  End Function ' FormatName

#End Region

End Class
