' Wraps Model.Lookup.BloodworkDeferredReason as a LookupBase item and converts both ways:
' implicitly to a newly built model holding just ID and Name, and explicitly from a model by
' wrapping it.
Imports Tormevo.Model

Namespace Lookup

    Public Class BloodworkDeferredReason
        Inherits LookupBase

        Public ReadOnly Property BloodworkDeferredReasonModel() As Model.Lookup.BloodworkDeferredReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BloodworkDeferredReason)
            End Get
        End Property

        Public Sub New(ByVal BloodworkDeferredReasonModel As Model.Lookup.BloodworkDeferredReason)
            MyBase.New()
            Me.m_LookupBase = BloodworkDeferredReasonModel
        End Sub

        Public Overloads Shared Widening Operator CType(ByVal ExistingBloodworkDeferredReason As Tormevo.Clinic.ViewModel.Lookup.BloodworkDeferredReason) As Tormevo.Model.Lookup.BloodworkDeferredReason

            ' Nothing, or a wrapper whose model is Nothing, yields Nothing instead of a default
            ' model.
            If ExistingBloodworkDeferredReason IsNot Nothing Then
                If ExistingBloodworkDeferredReason.LookupBaseModel IsNot Nothing Then
                    ' A separate model instance is built, so fields other than ID and Name keep
                    ' whatever defaults the model type gives them.
                    Dim BloodworkDeferredReason As New Tormevo.Model.Lookup.BloodworkDeferredReason With {.ID = ExistingBloodworkDeferredReason.ID}
                    BloodworkDeferredReason.Name = ExistingBloodworkDeferredReason.Name
                    Return BloodworkDeferredReason
                End If
            End If

            Return Nothing

        End Operator

        Public Overloads Shared Narrowing Operator CType(ByVal ExistingBloodworkDeferredReason As Tormevo.Model.Lookup.BloodworkDeferredReason) As Tormevo.Clinic.ViewModel.Lookup.BloodworkDeferredReason

            ' No copy is made, because the new wrapper keeps a reference to the model passed in.
            If ExistingBloodworkDeferredReason IsNot Nothing Then
                Return New Tormevo.Clinic.ViewModel.Lookup.BloodworkDeferredReason(ExistingBloodworkDeferredReason)
            End If

            Return Nothing

        End Operator

    End Class

End Namespace
