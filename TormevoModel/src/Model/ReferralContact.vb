Namespace Tormevo.Model
    ''' <summary>
    ''' Referral Contact record, as the view models read it.
    ''' </summary>
    Public Class ReferralContact
        Public Property IndividualID As Integer
        Public Property Individual As Individual
        Public Property IndividualIsExists As Boolean
        Public Property Notice As String
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
        Public Property ReferralContactDetails As List(Of ReferralContactDetail)
    End Class
End Namespace
