Imports Tormevo.Model

Namespace Lookup

    Public Class DeliveryType
        Inherits LookupBase

        Public ReadOnly Property DeliveryTypeModel() As Model.Lookup.DeliveryType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.DeliveryType)
            End Get
        End Property

        ''' <summary>
        ''' A Nothing model is allowed; inherited members then fall back to 0, -1, empty and
        ''' inactive.
        ''' </summary>
        Public Sub New(ByVal DeliveryTypeModel As Model.Lookup.DeliveryType)
            MyBase.New()
            Me.m_LookupBase = DeliveryTypeModel
        End Sub

    End Class

End Namespace
