Namespace Tormevo.Model

    ''' <summary>
    ''' What every stored address is: the communication queue holds a family's or a clinic's mailing or
    ''' physical address as one of these before putting it on a mailing label.
    ''' </summary>
    Public Class BaseMailingAddress
        Inherits ModelBase

    End Class

End Namespace
