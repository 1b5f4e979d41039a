Namespace Tormevo.Model

    ''' <summary>
    ''' Child social contact record, as the view models read it.
    ''' </summary>
    Public Class ChildSocialContact
        Inherits ModelBase

    End Class

End Namespace
