Public Module constants
    ''' <summary>
    ''' Major, minor and build parts of the program version, here 3.2.0.
    ''' </summary>
    Public ReadOnly cVersion As New Version(3, 2, 0)
    Public ReadOnly CopyYear As String = "2008-2022"
End Module
