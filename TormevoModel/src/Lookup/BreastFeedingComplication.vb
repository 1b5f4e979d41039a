Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Breast feeding complication lookup item.
    ''' </summary>
    Public Class BreastFeedingComplication
        Inherits LookupBase
        Public Property AppliesToWoman As Boolean

    End Class

End Namespace
