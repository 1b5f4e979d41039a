Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding frequency lookup item.
    ''' </summary>
    Public Class BreastFeedingFrequency
        Inherits LookupBase

    End Class

End Namespace
