Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding complication lookup item.
    ''' </summary>
    Public Class BreastFeedingComplication
        Inherits LookupBase

    End Class

End Namespace
