Namespace Lookup
    ''' <summary>
    ''' One value of a custom value collection (for example a height fraction) offered in a list.
    ''' </summary>
    Public Class CustomValueCollectionItem
        Inherits LookupBase

        Public Sub New(ByVal CustomValueCollectionItem As Tormevo.Model.Lookup.CustomValueCollectionItem)
            MyBase.New(CustomValueCollectionItem)
        End Sub

        Public ReadOnly Property CustomValueCollectionItemModel As Tormevo.Model.Lookup.CustomValueCollectionItem
            Get
                Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.CustomValueCollectionItem)
            End Get
        End Property

        Public ReadOnly Property Value As Object
            Get
                Return CustomValueCollectionItemModel.Value
            End Get
        End Property
    End Class
End Namespace
