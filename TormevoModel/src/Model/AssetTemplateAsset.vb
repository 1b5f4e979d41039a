Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template asset record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplateAsset
        Inherits ModelBase

    End Class

End Namespace
