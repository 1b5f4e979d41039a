Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding peer counseling contact type lookup item.
    ''' </summary>
    Public Class BreastFeedingPeerCounselingContactType
        Inherits LookupBase

    End Class

End Namespace
