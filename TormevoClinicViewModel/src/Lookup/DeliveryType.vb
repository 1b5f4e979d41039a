' Wraps Model.Lookup.DeliveryType as a LookupBase item, with an implicit conversion that builds a
' new model from ID and Name and an explicit one that wraps an existing model.
Imports Tormevo.Model

Namespace Lookup

    Public Class DeliveryType
        Inherits LookupBase

        Public ReadOnly Property DeliveryTypeModel() As Model.Lookup.DeliveryType
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.DeliveryType)
            End Get
        End Property

        Public Sub New(ByVal DeliveryTypeModel As Model.Lookup.DeliveryType)
            MyBase.New()
            Me.m_LookupBase = DeliveryTypeModel
        End Sub

        ''' <summary>A new model carrying the ID and Name; Nothing converts to Nothing.</summary>
        Public Shared Widening Operator CType(ByVal ExistingDeliveryType As DeliveryType) As Tormevo.Model.Lookup.DeliveryType
            ' A wrapper with no model is treated like Nothing, so it never becomes a model with ID
            ' 0.
            If ExistingDeliveryType Is Nothing OrElse ExistingDeliveryType.LookupBaseModel Is Nothing Then Return Nothing
            ' Fields beyond ID and Name stay at their defaults in the returned model.
            Return New Tormevo.Model.Lookup.DeliveryType With {.ID = ExistingDeliveryType.ID, .Name = ExistingDeliveryType.Name}
        End Operator

        ''' <summary>Wraps the model given; Nothing converts to Nothing.</summary>
        Public Shared Narrowing Operator CType(ByVal ExistingDeliveryType As Tormevo.Model.Lookup.DeliveryType) As DeliveryType
            If ExistingDeliveryType Is Nothing Then Return Nothing
            Return New DeliveryType(ExistingDeliveryType)
        End Operator

    End Class

End Namespace
