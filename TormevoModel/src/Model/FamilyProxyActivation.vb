Namespace Tormevo.Model

    ''' <summary>
    ''' Family proxy activation record, as the view models read it.
    ''' </summary>
    Public Class FamilyProxyActivation
        Inherits ModelBase

    End Class

End Namespace
