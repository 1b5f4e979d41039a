Namespace Tormevo.Model

    ''' <summary>
    ''' Breast feeding peer counseling record, as the view models read it.
    ''' </summary>
    Public Class BreastFeedingPeerCounseling
        Inherits ModelBase

    End Class

End Namespace
