Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Application in eligibility reason lookup item.
    ''' </summary>
    Public Class ApplicationInEligibilityReason
        Inherits LookupBase

    End Class

End Namespace
