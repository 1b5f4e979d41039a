Namespace Tormevo.Model

    ''' <summary>
    ''' Certification record, as the view models read it.
    ''' </summary>
    Public Class Certification
        Inherits ModelBase

        Public Property CertificationSignatureID As Integer?
        Public Property EndDate As Date
        Public Property IncomeContact As String
        Public Property Individual As Individual
        Public Property IsHighRisk As Boolean
        Public Property MissingDocuments As String
        Public Property PriorityLevel As Lookup.PriorityLevel
        Public Property StartDate As Date
        Public Property TemporaryEndDate As Date?
        Public Property TheEffectiveEndDate As Date
        Public Property WicCategory As WicCategory
        Public Property ctPriorityLevelID As Integer
        Public Property ctWICCategoryID As Integer

        Public Property IndividualID As Integer
        Public Property IsOnWaitList As Boolean
    End Class

End Namespace
