Namespace Tormevo.Model

    ''' <summary>
    ''' Alternate unit of measure record, as the view models read it.
    ''' </summary>
    Public Class AlternateUnitOfMeasure
        Inherits ModelBase

    End Class

End Namespace
