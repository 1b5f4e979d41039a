Namespace Lookup
    ''' <summary>
    ''' Bindable wrapper for a reason why height and weight were not measured.
    ''' </summary>
    Public Class HeightWeightDeferredReason
        Inherits LookupBase

        Public ReadOnly Property HeightWeightDeferredReasonModel() As Tormevo.Model.Lookup.HeightWeightDeferredReason
            Get
                Return m_LookupBase
            End Get
        End Property

        Public Sub New(ByVal HeightWeightDeferredReasonModel As Tormevo.Model.Lookup.HeightWeightDeferredReason)
            m_LookupBase = HeightWeightDeferredReasonModel
        End Sub

        ''' <summary>A new model carrying the ID and Name; Nothing converts to Nothing.</summary>
        Public Shared Widening Operator CType(ByVal ExistingHeightWeightDeferredReason As HeightWeightDeferredReason) As Tormevo.Model.Lookup.HeightWeightDeferredReason
            If ExistingHeightWeightDeferredReason Is Nothing OrElse ExistingHeightWeightDeferredReason.m_LookupBase Is Nothing Then Return Nothing
            Return New Tormevo.Model.Lookup.HeightWeightDeferredReason With {.ID = ExistingHeightWeightDeferredReason.ID, .Name = ExistingHeightWeightDeferredReason.Name}
        End Operator

        ''' <summary>Wraps the model given; Nothing converts to Nothing.</summary>
        Public Shared Narrowing Operator CType(ByVal ExistingHeightWeightDeferredReason As Tormevo.Model.Lookup.HeightWeightDeferredReason) As HeightWeightDeferredReason
            If ExistingHeightWeightDeferredReason Is Nothing Then Return Nothing
            Return New HeightWeightDeferredReason(ExistingHeightWeightDeferredReason)
        End Operator
    End Class
End Namespace
