Namespace Tormevo.Model
    ''' <summary>
    ''' Parent Guardian Care Taker record, as the view models read it.
    ''' </summary>
    Public Class ParentGuardianCareTaker
        Public Property DateOfBirth As Date?
        Public Property FirstName As String
        Public Property LastName As String
        Public Property IdentityDocument As Lookup.IdentityDocument
        Public Property SSN As String
        Public Property MiddleName As String
        Public Property Suffix As String
        Public Property AliasName As String
        Public Property MaidenName As String
        Public Property MaritalStatus As Lookup.MaritalStatus
        Public Property EducationLevel As Lookup.EducationLevel
        Public Property IsParticipant As Boolean
        Public Property IdentityDocumentID As Integer?
    End Class
End Namespace
