Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template asset record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplateAsset
        Inherits ModelBase

        Public Property Asset As Asset
        Public Property AssetID As Integer
        Public Property AssetTemplate As AssetTemplate
        Public Property AssetTemplateID As Integer

    End Class

End Namespace
