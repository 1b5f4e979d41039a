Namespace Tormevo.Model
    ''' <summary>
    ''' Individual Duplicate Search Result record, as the view models read it.
    ''' </summary>
    Public Class IndividualDuplicateSearchResult
        Inherits ModelBase

        ''' <summary>
        ''' Only ctEthnicityID is nullable here, so a result can carry no ethnicity ID.
        ''' </summary>
        Public Property ctEthnicityID As Integer?
        Public Property ParticipantId As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property MiddleName As String
        Public Property AliasName As String
        ''' <summary>
        ''' DateOfBirth and FamilyID are not nullable, so an unset one reads as Date.MinValue or 0,
        ''' not Nothing.
        ''' </summary>
        Public Property DateOfBirth As Date
        Public Property Gender As Gender
        Public Property MaidenName As String
        Public Property SSN As String
        Public Property FamilyID As Integer
    End Class
End Namespace
