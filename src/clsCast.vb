' Holds one cast-list entry. The entry is either a person credited with a role, or a divider row
' (group start, group end or episode) whose caption is kept in FirstName. The full constructor
' adjusts the person's name according to clsSettings: it either splits the credited name into
' parts, or rewrites a Jr./Sr. suffix and may keep the original spelling as the credited name. It
' then sets the birth year text, and FormatName builds the display line from these fields. Role
' and IsChecked report changes through PropertyChanged, and IsChecked also raises CheckedChanged
' with the entry itself.
Imports System.ComponentModel
Imports System.Text

Public Class clsCast
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Raised on every IsChecked assignment, even when the value is unchanged, right after
    ''' PropertyChanged.
    ''' </summary>
    Event CheckedChanged(Cast As clsCast)
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Property UseImdbCreditedForName As Boolean
    Property IsDivider As Boolean
    Property FirstName As String
    Property MiddleName As String
    Property LastName As String
    Property CreditedName As String
    ''' <summary>
    ''' Display text for the year: the number when BirthYear is positive, "????" when the
    ''' constructor's clsCommon.GetBYs lookup returns something, and otherwise left unset.
    ''' </summary>
    Property BirthYearString As String
    Public Property Role As String
        Get
            Return m_Role
        End Get
        Set(value As String)
            m_Role = value
            OnPropertyChanged("Role")
        End Set
    End Property
    Dim m_Role As String
    Property BirthYear As Integer
    Property Voice As Boolean
    Property Uncredited As Boolean
    Property Puppeteer As Boolean
    ''' <summary>
    ''' Selects the FormatName branch; the full constructor always sets Person, while the caption
    ''' constructor accepts any item type.
    ''' </summary>
    Property Type As clsCommon.eItemType

    ReadOnly Property HasCreditedName As Boolean
        Get
            ' VB string comparison treats Nothing as equal to an empty string, so an unset
            ' CreditedName also gives False, which is the case after the constructor parses a
            ' credited name.
            Return CreditedName <> String.Empty
        End Get
    End Property

    ReadOnly Property CommonName As String
        Get
            Try
                ' Ignores CreditedName; with MiddleName empty, "John  Smith" becomes "John Smith".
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
            RaiseEvent CheckedChanged(Me)
        End Set
    End Property
    Dim m_IsChecked As Boolean

    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    Public Property IsChanged As Boolean
    ''' <summary>
    ''' Rebuilds through the full constructor, so the name handling and the birth year lookup run
    ''' again under the current settings. The copy's Type is always Person, and IsChecked and
    ''' IsChanged start False.
    ''' </summary>
    Public Function Copy() As clsCast
        Return New clsCast(FirstName, MiddleName, LastName, CreditedName, Role, BirthYear, Voice, Uncredited, Puppeteer)
    End Function

    ReadOnly Property FormattedName As String
        Get
            Return FormatName()
        End Get
    End Property

    ''' <summary>
    ''' Used for divider rows: Caption goes into FirstName, which FormatName prefixes with "Group: "
    ''' or "Episode: ", and no name handling runs.
    ''' </summary>
    Public Sub New(Caption As String, Type As clsCommon.eItemType)
        FirstName = Caption
        Me.Type = Type
    End Sub

    Public Sub New(FirstName As String, MiddleName As String, LastName As String, CreditedName As String, Role As String, BirthYear As Integer, Voice As Boolean, Uncredited As Boolean, Puppeteer As Boolean)
        ' With UseAsCredited on, the credited name replaces the passed name parts and CreditedName
        ' itself stays unset, so FormatName prints the parsed parts instead.
        If clsSettings.UseAsCredited AndAlso CreditedName <> String.Empty Then
            ParseCredited(CreditedName)
        Else
            Me.FirstName = FirstName
            Me.MiddleName = MiddleName
            Me.LastName = CheckJrSr(LastName)
            Me.CreditedName = CreditedName
            ' When CheckJrSr changed the suffix and there is no credited name, the original
            ' spelling is kept for display: last name "Smith Jr" becomes "Smith, Jr." while
            ' CreditedName becomes "John Smith Jr".
            If clsSettings.AsCreditedIfFixed AndAlso Me.CreditedName = String.Empty AndAlso Me.LastName <> LastName Then
                Me.CreditedName = $"{Me.FirstName} {Me.MiddleName} {LastName}".Replace("  ", " ")
            End If
        End If

        Me.BirthYear = BirthYear
        Me.Voice = Voice
        Me.Uncredited = Uncredited
        Me.Puppeteer = Puppeteer
        Me.Role = Role
        Me.Type = clsCommon.eItemType.Person

        ' FormattedName is read here while BirthYearString is still unset, so the text passed to
        ' clsCommon.GetBYs has no bracketed year.
        If BirthYear > 0 Then
            BirthYearString = BirthYear.ToString
        ElseIf clsCommon.GetBYs(FormattedName) IsNot Nothing Then
            BirthYearString = "????"
        End If
    End Sub

    Private Sub ParseCredited(Cred As String)
        ' Split with no arguments breaks on whitespace: "John Paul Smith" gives First "John",
        ' Middle "Paul", Last "Smith". A single word sets only FirstName, and every word between
        ' the first and the last joins MiddleName.
        Dim bits As String() = Cred.Split
        FirstName = bits(0)
        MiddleName = String.Empty
        LastName = String.Empty
        Select Case bits.Count
            Case 1
            Case 2
                LastName = bits(1)
            Case Else
                Dim Mids As New List(Of String)
                LastName = bits(bits.Count - 1)
                For I As Integer = 1 To bits.Count - 2
                    Mids.Add(bits(I))
                Next
                MiddleName = String.Join(" ", Mids)
        End Select
    End Sub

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
                    ' An unset year compares equal to String.Empty and prints nothing, as does
                    ' "0".
                    If BirthYearString <> String.Empty AndAlso BirthYearString <> "0" Then
                        Caption.Append($"[{BirthYearString}] ")
                    End If
                    ' Example: John, no middle name, Smith, year "1970", Voice and Uncredited
                    ' builds "John  Smith [1970] (Voice, Uncredited)", and the double space is
                    ' then collapsed.
                    If Voice OrElse Uncredited OrElse Puppeteer Then
                        Caption.Append("(")
                        Dim Info As New List(Of String)
                        If Voice Then Info.Add("Voice")
                        If Uncredited Then Info.Add("Uncredited")
                        If Puppeteer Then Info.Add("Puppeteer")
                        Caption.Append(String.Join(", ", Info.ToArray))
                        Caption.Append(")")
                    End If
                    Return Caption.ToString.Replace("  ", " ").Trim
                Case clsCommon.eItemType.GroupDivider
                    Return "Group: " & FirstName
                Case clsCommon.eItemType.EndDivider
                    Return "Group End"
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
    ''' Rewrites a trailing Jr/Sr word into the ", Jr." or ", Sr." form. Input that is Nothing, has
    ''' no inner space, or ends in any other word is returned unchanged.
    ''' </summary>
    Private Function CheckJrSr(LastName As String) As String
        Dim PossJS As String = LastName
        Try
            If LastName IsNot Nothing Then
                Dim IndexOfSpace As Integer = LastName.LastIndexOf(" ")
                ' Requiring the space past index 0 guarantees that the character before it exists
                ' for the comma check.
                If IndexOfSpace > 0 Then
                    Dim Possible As String = LastName.Substring(IndexOfSpace + 1).ToLower
                    Dim RemoveJS As String = LastName.Substring(0, IndexOfSpace)
                    Const Comma As String = ","
                    ' Without a comma, "Smith jr." becomes "Smith, Jr."; with one, RemoveJS keeps
                    ' the comma, so "Smith, jr" becomes "Smith, Jr.", while "Smith, Jr." is
                    ' returned as is.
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
