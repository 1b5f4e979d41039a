Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplate
        Inherits ModelBase

    End Class

End Namespace
