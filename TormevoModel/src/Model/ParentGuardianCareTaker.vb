Namespace Tormevo.Model
    ''' <summary>
    ''' Parent Guardian Care Taker record, as the view models read it.
    ''' </summary>
    Public Class ParentGuardianCareTaker
        Inherits ModelBase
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

        Public ReadOnly Property FullName As String
            Get
                Return FirstName & " " & LastName
            End Get
        End Property

        ''' <summary>The first name and the middle initial ("Jane Q"), or the first name alone.</summary>
        Public ReadOnly Property FirstNameMiddleInitial As String
            Get
                Return If(String.IsNullOrEmpty(MiddleName), FirstName, FirstName & " " & MiddleName.Substring(0, 1))
            End Get
        End Property
        ''' <summary>The ID of EducationLevel.</summary>
        Public Property EducationLevelID As Integer?
        ''' <summary>The ID of MaritalStatus.</summary>
        Public Property MaritalStatusID As Integer?

    End Class
End Namespace
