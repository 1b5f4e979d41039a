Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding stopped reason lookup item.
    ''' </summary>
    Public Class BreastFeedingStoppedReason
        Inherits LookupBase

    End Class

End Namespace
