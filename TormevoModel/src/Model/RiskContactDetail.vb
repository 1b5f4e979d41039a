Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Contact Detail record, as the view models read it.
    ''' </summary>
    Public Class RiskContactDetail
        Inherits ModelBase

        Public Property RiskFactor As RiskFactor
        Public Property HasCPAOverridden As Boolean?
        Public Property CommentThreadID As Integer?
        Public Property IsHighRisk As Boolean
        Public Property CreatedByAppUser As AppUser
        Public Property RiskContact As RiskContact
        Public Property RiskFactorID As Integer
    End Class
End Namespace
