Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding stopped age lookup item.
    ''' </summary>
    Public Class BreastFeedingStoppedAge
        Inherits LookupBase

    End Class

End Namespace
