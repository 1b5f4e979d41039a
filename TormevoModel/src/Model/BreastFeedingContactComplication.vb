Namespace Tormevo.Model

    ''' <summary>
    ''' Breast feeding contact complication record, as the view models read it.
    ''' </summary>
    Public Class BreastFeedingContactComplication
        Inherits ModelBase
        Public Property Complication As Lookup.BreastFeedingComplication

    End Class

End Namespace
