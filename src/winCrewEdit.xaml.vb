' Implements a WPF dialog that edits one clsCrew's name, credited name, birth year and credit type
' and subtype. Each credit type is a ComboBoxItem whose Tag holds that type's subtype list, and
' choosing a type refills the subtype combo from it. On Loaded the crew's fields are copied into
' the controls, the stored type and subtype are selected, and candidate birth years from
' clsCommon.GetBYs are offered in cboBirthYear. OK writes the controls back into the same clsCrew
' through UpdateObject before setting DialogResult, and the caller reads the result through Crew.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CastCrewCheck.ucNameParser
Public Class winCrewEdit
    Private ReadOnly m_objCrew As clsCrew
    ''' <summary>
    ''' Subtype lists stored in the Tags of the credit type items; winCrewEdit_Loaded finds a stored
    ''' subtype by its index in the matching array, so item order here is the combo order.
    ''' </summary>
    Private ReadOnly ArtArr() As String = {"Production Designer", "Art Director", "Costume Designer", "Make-up Artist", "Visual Effects", "Make-up Effects", "Creature Design", "Other"}
    ''' <summary>
    ''' Must keep the same order as the items added in Initialize_cbCreditType, because Loaded uses
    ''' the index in this array as the combo's SelectedIndex.
    ''' </summary>
    Private ReadOnly CategoryArr() As String = {"Direction", "Writing", "Production", "Cinematography", "Film Editing", "Music", "Sound", "Art", "Other"}
    Private ReadOnly CinematographyArr() As String = {"Director of Photography", "Cinematographer", "Custom"}
    Private ReadOnly DirectionArr() As String = {"Director", "Custom"}
    Private ReadOnly FilmEditingArr() As String = {"Film Editor", "Custom"}
    ''' <summary>
    ''' True only for the two new-crew constructors; it makes OK depend on a non-blank first name.
    ''' </summary>
    Private ReadOnly m_NewCrew As Boolean
    Private ReadOnly MusicArr() As String = {"Composer", "Song Writer", "Theme By", "Custom"}
    Private ReadOnly ProductionArr() As String = {"Producer", "Executive Producer", "Custom"}
    Private ReadOnly SoundArr() As String = {"Sound", "Sound Designer", "Supervising Sound Editor", "Sound Editor", "Sound Re-Recording Mixer", "Production Sound Mixer", "Custom"}
    Private ReadOnly WritingArr() As String = {"Original Material By", "Screenwriter", "Writer", "Original Characters By", "Created By", "Story By", "Developed By", "Custom"}

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_NewCrew = True
        ' A blank crew has BirthYear 0, which Loaded shows as "0" and which counts as an unknown
        ' year.
        m_objCrew = New clsCrew("", "", "", "", 0, "", "", "")
        ' Stays disabled until txtFirstName_TextChanged sees a non-blank first name.
        btnOK.IsEnabled = False
    End Sub


    Public Sub New(Crew As s_ParsedName)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_NewCrew = True
        m_objCrew = New clsCrew(Crew.First, Crew.Middle, Crew.Last, "", 0, "", "", "")
        txtBirthYear.Focus()
    End Sub


    ''' <summary>
    ''' Edits are written into the object passed in, and m_NewCrew stays False, so a blank first
    ''' name does not disable OK.
    ''' </summary>
    Public Sub New(objCrew As clsCrew)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_objCrew = objCrew
    End Sub


    Public ReadOnly Property Crew As clsCrew
        Get
            Return m_objCrew
        End Get
    End Property

    ''' <summary>
    ''' Content is the text shown and also what UpdateObject saves as CreditType; a Nothing Tag
    ''' marks a type without subtypes.
    ''' </summary>
    Private Function AddItem(ByVal Name As String, ByVal Content As String()) As ComboBoxItem
        Dim Item As New ComboBoxItem
        Try
            Item.Content = Name
            Item.Tag = Content
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Item
    End Function

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try
            ' UpdateObject catches its own exceptions, so DialogResult is still set afterwards and
            ' the modal dialog closes.
            UpdateObject()
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Me.DialogResult = True
    End Sub


    Private Sub cbCreditSubtype_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbCreditSubtype.SelectionChanged
        Try
            ' Editable only when both the type and the subtype are the last entries; with the
            ' empty list of the last type ("Other"), Count - 1 and SelectedIndex are both -1.
            If (cbCreditType.SelectedIndex = cbCreditType.Items.Count - 1) Then
                If (cbCreditSubtype.SelectedIndex = cbCreditSubtype.Items.Count - 1) Then
                    cbCreditSubtype.IsEditable = True
                End If
            Else
                cbCreditSubtype.IsEditable = False
            End If
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub cbCreditType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbCreditType.SelectionChanged
        Try
            Dim TypeItem As ComboBoxItem
            Dim i As Integer
            Dim Subtypes() As String
            ' Cleared first so one type's subtypes never mix with another's; selecting index 0
            ' below raises cbCreditSubtype_SelectionChanged.
            cbCreditSubtype.Items.Clear()
            TypeItem = DirectCast(cbCreditType.SelectedItem, ComboBoxItem)
            If TypeItem IsNot Nothing Then
                If TypeItem.Tag IsNot Nothing Then
                    Subtypes = DirectCast(TypeItem.Tag, String())
                    For i = 0 To Subtypes.Length - 1
                        cbCreditSubtype.Items.Add(Subtypes(i))
                    Next
                    cbCreditSubtype.SelectedIndex = 0
                End If
            End If
            ' The subtype combo is enabled only when the chosen type carries a subtype array, so
            ' "Other" leaves it empty and disabled.
            cbCreditSubtype.IsEnabled = If(TypeItem Is Nothing, False, TypeItem.Tag IsNot Nothing)
            e.Handled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub Initialize_cbCreditType()
        Try
            With cbCreditType.Items
                .Add(AddItem("Direction", DirectionArr))
                .Add(AddItem("Writing", WritingArr))
                .Add(AddItem("Production", ProductionArr))
                .Add(AddItem("Cinematography", CinematographyArr))
                .Add(AddItem("Film Editing", FilmEditingArr))
                .Add(AddItem("Music", MusicArr))
                .Add(AddItem("Sound", SoundArr))
                .Add(AddItem("Art", ArtArr))
                .Add(AddItem("Other", Nothing))
            End With
            ' Raises cbCreditType_SelectionChanged, so the Direction subtypes are loaded before
            ' Loaded restores the stored credit.
            cbCreditType.SelectedIndex = 0
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub txtFirstName_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtFirstName.TextChanged
        Try
            ' Trim keeps a whitespace-only name from enabling OK.
            If m_NewCrew Then btnOK.IsEnabled = txtFirstName.Text.Trim <> String.Empty
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub UpdateObject()
        Try
            With m_objCrew
                .FirstName = txtFirstName.Text
                .MiddleName = txtMiddleName.Text
                .LastName = txtLastName.Text
                .CreditedName = txtCreditedAS.Text
                ' Val reads leading digits only, so "19ab" gives 19, and empty or non-numeric
                ' text gives 0.
                .BirthYear = CInt(Val(txtBirthYear.Text))
                ' Derived from the parsed number, so an unknown or unreadable year is stored as
                ' "0", the value Loaded checks for.
                .BirthYearString = .BirthYear.ToString
                ' The items are ComboBoxItems and no SelectedValuePath is set, so SelectedValue is
                ' the item itself. An unknown stored type leaves no selection, and it is kept.
                If cbCreditType.SelectedValue IsNot Nothing Then .CreditType = CStr(DirectCast(cbCreditType.SelectedValue, ComboBoxItem).Content)
                ' The editable combo returns typed text; otherwise SelectedValue is the plain
                ' subtype string added from the Tag array.
                If cbCreditSubtype.IsEditable Then
                    .CreditSubtype = cbCreditSubtype.Text
                Else
                    .CreditSubtype = CStr(cbCreditSubtype.SelectedValue)
                End If
                .CustomRole = txtCustomRole.Text
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: types are built first, and setting the stored type repopulates the subtypes
    ''' before the Select Case picks one by its index in that same array.
    ''' </summary>
    Private Sub winCrewEdit_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            Dim BirthYears As List(Of String)
            Initialize_cbCreditType()
            With m_objCrew
                txtFirstName.Text = .FirstName
                txtMiddleName.Text = .MiddleName
                txtLastName.Text = .LastName
                txtCreditedAS.Text = .CreditedName
                txtBirthYear.Text = .BirthYear.ToString
                txtCustomRole.Text = m_objCrew.CustomRole
                If .CreditType <> String.Empty Then
                    ' Array.IndexOf returns -1 for an unknown type, which clears the selection;
                    ' for example "Sound" gives index 6.
                    cbCreditType.SelectedIndex = Array.IndexOf(CategoryArr, .CreditType)
                End If
            End With
            ' Index 8 ("Other") and -1 match no case, since they have no subtype list; a subtype
            ' not in the array gives -1 and no selection, e.g. "Sound Editor" under Sound gives 3.
            Select Case cbCreditType.SelectedIndex
                Case 0
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(DirectionArr, m_objCrew.CreditSubtype)
                Case 1
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(WritingArr, m_objCrew.CreditSubtype)
                Case 2
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(ProductionArr, m_objCrew.CreditSubtype)
                Case 3
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(CinematographyArr, m_objCrew.CreditSubtype)
                Case 4
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(FilmEditingArr, m_objCrew.CreditSubtype)
                Case 5
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(MusicArr, m_objCrew.CreditSubtype)
                Case 6
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(SoundArr, m_objCrew.CreditSubtype)
                Case 7
                    cbCreditSubtype.SelectedIndex = Array.IndexOf(ArtArr, m_objCrew.CreditSubtype)

            End Select
            'Load potential birth year list, if possible
            BirthYears = clsCommon.GetBYs(FormatName())
            ' When candidates exist, OK is turned off until one matches the shown year, or for an
            ' unknown year ("0") an entry containing "?"; setting SelectedIndex raises
            ' cboBirthYear_SelectionChanged, which rewrites txtBirthYear.
            If BirthYears IsNot Nothing Then
                Dim i As Integer
                btnOK.IsEnabled = False
                For i = 0 To BirthYears.Count - 1
                    Dim CurYear As String = BirthYears.Item(i)
                    cboBirthYear.Items.Add(CurYear)
                    ' For example, with txtBirthYear "1950" and candidates "1950" and "1962",
                    ' index 0 is selected and OK is enabled.
                    If CurYear = txtBirthYear.Text Then
                        cboBirthYear.SelectedIndex = i
                        btnOK.IsEnabled = True
                    Else
                        If m_objCrew.BirthYearString = "0" AndAlso CurYear.Contains("?") Then
                            cboBirthYear.SelectedIndex = i
                            btnOK.IsEnabled = True
                        End If
                    End If

                Next
                ' Shown only when candidates were loaded; Escape hides it again.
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
    End Sub

    Private Function FormatName() As String
        Dim Result As String = String.Empty
        Try
            With m_objCrew
                ' Replace runs once, so an empty middle name turns "Ann  Lee" into "Ann Lee",
                ' while an empty last name still leaves one trailing space ("Ann ").
                Result = String.Format("{0} {1} {2}", .FirstName, .MiddleName, .LastName).Replace("  ", " ")
            End With
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return Result
    End Function

    Private Sub cboBirthYear_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cboBirthYear.SelectionChanged
        Try
            Dim IncomingYear As String = cboBirthYear.SelectedValue.ToString
            ' A "?" entry maps to "0", the same value UpdateObject stores for an unknown year.
            If IncomingYear.Contains("?") Then IncomingYear = "0"
            txtBirthYear.Text = IncomingYear
            btnOK.IsEnabled = True
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub winCrewEdit_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        Try
            If e.Key = Key.Escape Then
                ' Escape acts only while candidates are shown; hiding them enables OK so a typed
                ' year can be kept without picking one.
                If cboBirthYear.Visibility = Visibility.Visible Then
                    cboBirthYear.Visibility = Visibility.Collapsed
                    btnOK.IsEnabled = True
                End If

            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
