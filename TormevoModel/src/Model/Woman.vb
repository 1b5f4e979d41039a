Namespace Tormevo.Model
    ''' <summary>
    ''' Woman record, as the view models read it.
    ''' </summary>
    Public Class Woman
        Inherits Individual

        Public Property WicCategory As WicCategory
        Public Property AliasName As String
        Public Property MaidenName As String
        Public Property Education As String
        Public Property MaritalStatus As Lookup.MaritalStatus
        Public Property IsRaceObserved As Boolean?
        Public Property CommentThreadID As Integer?
        Public Property EthnicityID As Integer?
        Public Property PhysicalPresenceExReason As String
        Public Property EducationID As Integer?
        Public Property EmploymentStatus As Lookup.EmploymentStatus
        Public Property MaritalStatusID As Integer?
        Public Property IsImmunizationConsent As Boolean
        Public Property IsIncarceratedStatus As Boolean
        Public Property WicCategoryData As String
    End Class
End Namespace
