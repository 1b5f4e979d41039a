' Wraps Model.Lookup.BloodworkExemptReason as a LookupBase item, converting implicitly to a fresh
' model built from ID and Name and explicitly from a model by wrapping it.
Imports Tormevo.Model

Namespace Lookup

    Public Class BloodworkExemptReason
        Inherits LookupBase

        Public ReadOnly Property BloodworkExemptReasonModel() As Model.Lookup.BloodworkExemptReason
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BloodworkExemptReason)
            End Get
        End Property

        Public Sub New(ByVal BloodworkExemptReasonModel As Model.Lookup.BloodworkExemptReason)
            MyBase.New()
            Me.m_LookupBase = BloodworkExemptReasonModel
        End Sub

        Public Overloads Shared Widening Operator CType(ByVal ExistingBloodworkExemptReason As Tormevo.Clinic.ViewModel.Lookup.BloodworkExemptReason) As Tormevo.Model.Lookup.BloodworkExemptReason

            ' Returns Nothing for a Nothing wrapper and for a wrapper with no model, so callers
            ' never get a model with ID 0 from it.
            If ExistingBloodworkExemptReason IsNot Nothing Then
                If ExistingBloodworkExemptReason.LookupBaseModel IsNot Nothing Then
                    ' The new model is a separate object carrying only ID and Name.
                    Dim BloodworkExemptReason As New Tormevo.Model.Lookup.BloodworkExemptReason With {.ID = ExistingBloodworkExemptReason.ID}
                    BloodworkExemptReason.Name = ExistingBloodworkExemptReason.Name
                    Return BloodworkExemptReason
                End If
            End If

            Return Nothing

        End Operator

        Public Overloads Shared Narrowing Operator CType(ByVal ExistingBloodworkExemptReason As Tormevo.Model.Lookup.BloodworkExemptReason) As Tormevo.Clinic.ViewModel.Lookup.BloodworkExemptReason

            ' Wraps the very model passed in, and Nothing maps to Nothing.
            If ExistingBloodworkExemptReason IsNot Nothing Then
                Return New Tormevo.Clinic.ViewModel.Lookup.BloodworkExemptReason(ExistingBloodworkExemptReason)
            End If

            Return Nothing

        End Operator

    End Class

End Namespace
