''' <summary>
''' Splits a typed name into first, middle and last name, shown in three boxes that the user can
''' correct.
''' </summary>
Public Class ucNameParser

    Public Structure s_ParsedName
        Dim First As String
        Dim Middle As String
        Dim Last As String
    End Structure

    ''' <summary>
    ''' The first word is the first name, the last word the last name and the words between the
    ''' middle name, as clsCast.ParseCredited splits. A trailing Jr or Sr stays with the last name,
    ''' so "John Smith Jr." gives "Smith Jr.", which CheckJrSr turns into "Smith, Jr.".
    ''' </summary>
    Public WriteOnly Property NameToParse As String
        Set(value As String)
            Try
                Dim Words As New List(Of String)(value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
                If Words.Count > 2 AndAlso {"jr", "sr"}.Contains(Words.Last.TrimEnd("."c).ToLower) Then
                    Words(Words.Count - 2) &= " " & Words.Last
                    Words.RemoveAt(Words.Count - 1)
                End If
                txtFirstName.Text = If(Words.Count > 0, Words(0), String.Empty)
                txtMiddleName.Text = String.Join(" ", Words.Skip(1).Take(Words.Count - 2))
                txtLastName.Text = If(Words.Count > 1, Words.Last, String.Empty)
            Catch ex As Exception
                clsError.ShowError(ex)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The parts as they stand in the boxes.
    ''' </summary>
    Public ReadOnly Property ParsedName As s_ParsedName
        Get
            Return New s_ParsedName With {.First = txtFirstName.Text, .Middle = txtMiddleName.Text, .Last = txtLastName.Text}
        End Get
    End Property

End Class
