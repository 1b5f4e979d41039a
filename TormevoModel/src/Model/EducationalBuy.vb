Namespace Tormevo.Model

    ''' <summary>
    ''' Educational buy record, as the view models read it.
    ''' </summary>
    Public Class EducationalBuy
        Inherits ModelBase

    End Class

End Namespace
