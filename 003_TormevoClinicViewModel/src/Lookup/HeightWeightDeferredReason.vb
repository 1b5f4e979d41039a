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
    End Class
End Namespace
