Namespace Tormevo.Model

    ''' <summary>
    ''' Breast feeding contact record, as the view models read it.
    ''' </summary>
    Public Class BreastFeedingContact
        Inherits ModelBase

    End Class

End Namespace
