Namespace Tormevo.Model

    ''' <summary>
    ''' Farmers market location eligibility record, as the view models read it.
    ''' </summary>
    Public Class FarmersMarketLocationEligibility
        Inherits ModelBase

        Public Property Clinic As Clinic
        Public Property ClinicID As Integer
        Public Property FarmersMarketSeason As FarmersMarketSeason
        Public Property LocalAgency As LocalAgency
        Public Property LocalAgencyID As Integer

    End Class

End Namespace
