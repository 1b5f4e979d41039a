Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding peer counseling contact location lookup item.
    ''' </summary>
    Public Class BreastFeedingPeerCounselingContactLocation
        Inherits LookupBase

    End Class

End Namespace
