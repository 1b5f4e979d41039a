Namespace Tormevo.Model

    ''' <summary>
    ''' Cnds person record, as the view models read it.
    ''' </summary>
    Public Class CndsPerson
        Inherits ModelBase

        Public Property IndividualId As Integer
        Public Property ParticipantId As String
        Public Property FirstName As String
        Public Property MiddleInitial As String
        Public Property LastName As String
        Public Property NameSuffix As String
        Public Property DateOfBirth As Date?
        Public Property SexCode As String
        ''' <summary>One character per race, e.g. "25".</summary>
        Public Property RaceCodes As String
        Public Property Ethnicity As String
        Public Property EthnicityName As String
        Public Property PrimarySSN As String

    End Class

End Namespace
