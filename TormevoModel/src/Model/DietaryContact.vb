Namespace Tormevo.Model

    ''' <summary>
    ''' Dietary contact record, as the view models read it.
    ''' </summary>
    Public Class DietaryContact
        Inherits ModelBase

    End Class

End Namespace
