' Holds one crew-list entry: either a person with name parts, credited name, birth year, credit
' type and subtype plus an optional custom role, or a divider row whose caption sits in FirstName.
' The full constructor normalises a Jr./Sr. suffix, may keep the original spelling as the credited
' name, and sets the birth year text. FormatName and FormattedSubtype then build display text from
' these fields. Setting IsChecked raises PropertyChanged and then CheckedChanged with the entry as
' the argument.
Imports System.ComponentModel
Imports System.Text

Public Class clsCrew
    Implements INotifyPropertyChanged

    Event CheckedChanged(Crew As clsCrew)

    Property IsDivider As Boolean
    Property FirstName As String
    Property MiddleName As String
    Property LastName As String
    Property CreditedName As String
    Property BirthYear As Integer
    ''' <summary>
    ''' Besides classifying a person's credit, this labels divider rows in FormatName when IsDivider
    ''' is True.
    ''' </summary>
    Property CreditType As String
    Property CreditSubtype As String
    Property CustomRole As String
    Property BirthYearString As String
    Property Type As clsCommon.eItemType

    ReadOnly Property HasCreditedName As Boolean
        Get
            Return CreditedName <> String.Empty
        End Get
    End Property

    ReadOnly Property CommonName As String
        Get
            Try
                Return $"{FirstName} {MiddleName} {LastName}".Trim.Replace("  ", " ")
            Catch ex As Exception
                clsError.ShowError(ex)
                Return String.Empty
            End Try
        End Get
    End Property

    Property IsChecked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            m_IsChecked = value
            OnPropertyChanged("IsChecked")
            ' Fires on every assignment, even when the value is unchanged.
            RaiseEvent CheckedChanged(Me)
        End Set
    End Property
    Dim m_IsChecked As Boolean

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ReadOnly Property FormattedName As String
        Get
            Return FormatName()
        End Get
    End Property

    ReadOnly Property FormattedSubtype As String
        Get
            ' Example: subtype "Editor" with custom role "Assistant" gives "Editor (Custom:
            ' Assistant)"; an unset CustomRole counts as empty.
            If CustomRole <> String.Empty Then
                Return $"{CreditSubtype} (Custom: {CustomRole})"
            Else
                Return CreditSubtype
            End If
        End Get
    End Property

    Property IsChanged As Boolean

    ''' <summary>
    ''' Divider constructor: Caption is stored in FirstName for FormatName, and nothing else is set.
    ''' </summary>
    Public Sub New(Caption As String, Type As clsCommon.eItemType)
        FirstName = Caption
        Me.Type = Type
    End Sub

    ''' <summary>
    ''' Unlike the cast entry, a credited name is never split into parts here; the passed parts are
    ''' always kept, and only the last name's suffix is rewritten.
    ''' </summary>
    Public Sub New(FirstName As String, MiddleName As String, LastName As String, CreditedName As String, BirthYear As Integer, CreditType As String, CreditSubtype As String, CustomRole As String)
        Me.FirstName = FirstName
        Me.MiddleName = MiddleName
        Me.LastName = CheckJrSr(LastName)
        Me.CreditedName = CreditedName
        ' If CheckJrSr changed "Smith Sr" to "Smith, Sr." and there is no credited name,
        ' CreditedName becomes "John Smith Sr", so the display keeps the given spelling.
        If clsSettings.AsCreditedIfFixed AndAlso Me.CreditedName = String.Empty AndAlso Me.LastName <> LastName Then
            Me.CreditedName = $"{Me.FirstName} {Me.MiddleName} {LastName}".Replace("  ", " ")
        End If
        Me.BirthYear = BirthYear
        Me.CreditType = CreditType
        Me.CreditSubtype = CreditSubtype
        Me.CustomRole = CustomRole
        Me.Type = clsCommon.eItemType.Person
        ' FormattedName is read before BirthYearString is assigned, so GetBYs receives the
        ' bracket-free name.
        If BirthYear > 0 Then
            BirthYearString = BirthYear.ToString
        ElseIf clsCommon.GetBYs(FormattedName) IsNot Nothing Then
            BirthYearString = "????"
        End If
    End Sub

    ''' <summary>
    ''' Goes through the full constructor, so suffix handling and the year lookup run again; the
    ''' copy's Type is always Person and it starts unchecked.
    ''' </summary>
    Public Function Copy() As clsCrew
        Return New clsCrew(FirstName, MiddleName, LastName, CreditedName, BirthYear, CreditType, CreditSubtype, CustomRole)
    End Function

    Private Function FormatName() As String
        Try
            Select Case Type
                Case clsCommon.eItemType.Person
                    Dim Caption As New StringBuilder
                    If CreditedName <> String.Empty Then
                        Caption.Append(CreditedName & " ")
                    Else
                        Caption.Append(FirstName & " ")
                        Caption.Append(MiddleName & " ")
                        Caption.Append(LastName & " ")
                    End If
                    If BirthYearString <> String.Empty AndAlso BirthYearString <> "0" Then
                        Caption.Append($"[{BirthYearString}] ")
                    End If
                    ' Crew captions carry no Voice/Uncredited flags, only the name and the
                    ' bracketed year, e.g. "John Smith [1970]".
                    Return Caption.ToString.Replace("  ", " ").Trim
                Case clsCommon.eItemType.GroupDivider
                    ' With IsDivider set, the credit type replaces the word "Group": CreditType
                    ' "Sound" and caption "Mixing" give "Sound: Mixing", and the end row gives
                    ' "Sound End".
                    If IsDivider Then
                        Return CreditType & ": " & FirstName
                    Else
                        Return "Group: " & FirstName
                    End If
                Case clsCommon.eItemType.EndDivider
                    If IsDivider Then
                        Return CreditType & " End"
                    Else
                        Return "Group End"
                    End If
                Case clsCommon.eItemType.EpisodeDivider
                    Return "Episode: " & FirstName
                Case Else
                    Return String.Empty
            End Select
        Catch ex As Exception
            clsError.ShowError(ex)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Same suffix rule as the cast entry: "Jones sr" and "Jones, sr" both become "Jones, Sr.". Any
    ''' other ending passes through, and on an exception the error is shown and the input is
    ''' returned.
    ''' </summary>
    Private Function CheckJrSr(LastName As String) As String
        Dim PossJS As String = LastName
        Try
            If LastName IsNot Nothing Then
                Dim IndexOfSpace As Integer = LastName.LastIndexOf(" ")
                If IndexOfSpace > 0 Then
                    Dim Possible As String = LastName.Substring(IndexOfSpace + 1).ToLower
                    Dim RemoveJS As String = LastName.Substring(0, IndexOfSpace)
                    Const Comma As String = ","
                    ' After a comma only a bare "jr" or "sr" is rewritten, because RemoveJS
                    ' already ends with the comma.
                    If LastName.Substring(IndexOfSpace - 1, 1) <> Comma Then
                        'Name like John Smith Jr. or John Smith Sr.
                        If Possible = "jr" OrElse Possible = "jr." Then
                            PossJS = RemoveJS & ", Jr."
                        ElseIf Possible = "sr" OrElse Possible = "sr." Then
                            PossJS = RemoveJS & ", Sr."
                        End If
                    Else
                        'Name like John Smith, Jr. or John Smith, Sr.
                        If Possible = "jr" Then
                            PossJS = RemoveJS & " Jr."
                        ElseIf Possible = "sr" Then
                            PossJS = RemoveJS & " Sr."
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
        Return PossJS
    End Function
End Class
