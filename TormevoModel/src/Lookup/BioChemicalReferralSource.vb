Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Bio chemical referral source lookup item.
    ''' </summary>
    Public Class BioChemicalReferralSource
        Inherits LookupBase

    End Class

End Namespace
