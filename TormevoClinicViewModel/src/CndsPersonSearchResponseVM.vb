''' <summary>
''' Holds one person returned by a search as read-only values: identifying codes, name parts, a
''' birth date kept as text, and single-character demographic codes. Read-only auto-implemented
''' properties can be assigned only within the class itself.
''' </summary>
Public Class CndsPersonSearchResponseVM
    Public ReadOnly Property Identifier As String
    Public ReadOnly Property CheckDigit As Char
    Public ReadOnly Property CurrentStatusCode As String
    Public ReadOnly Property SoundexId As String
    Public ReadOnly Property LastName As String
    Public ReadOnly Property FirstName As String
    Public ReadOnly Property MiddleInitial As Char
    Public ReadOnly Property NameSuffix As String
    Public ReadOnly Property PrimarySSN As String
    Public ReadOnly Property DateOfBirth As String
    Public ReadOnly Property SexCode As Char
    Public ReadOnly Property Ethnicity As Char
    Public ReadOnly Property RaceCodes As String
End Class
