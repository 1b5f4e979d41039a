' Wraps Model.Lookup.BioChemicalReferralSource as a LookupBase item and converts both ways:
' implicitly to a fresh model built from this wrapper's ID and Name, and explicitly from a model
' by wrapping it.
Imports Tormevo.Model

Namespace Lookup

    Public Class BioChemicalReferralSource
        Inherits LookupBase

        Public ReadOnly Property BloodworkReferralSourceModel() As Model.Lookup.BioChemicalReferralSource
            Get
                Return DirectCast(m_LookupBase, Model.Lookup.BioChemicalReferralSource)
            End Get
        End Property

        Public Sub New(ByVal BloodworkReferralSourceModel As Model.Lookup.BioChemicalReferralSource)
            MyBase.New()
            Me.m_LookupBase = BloodworkReferralSourceModel
        End Sub

        Public Overloads Shared Widening Operator CType(ByVal ExistingBloodworkReferralSource As Tormevo.Clinic.ViewModel.Lookup.BioChemicalReferralSource) As Tormevo.Model.Lookup.BioChemicalReferralSource

            ' Both Nothing and a wrapper holding no model convert to Nothing, never to a model
            ' with ID 0.
            If ExistingBloodworkReferralSource IsNot Nothing Then
                If ExistingBloodworkReferralSource.LookupBaseModel IsNot Nothing Then
                    ' Only ID and Name are carried, and the result is a new object rather than
                    ' LookupBaseModel, so its other fields keep their defaults.
                    Dim BloodworkReferralSource As New Tormevo.Model.Lookup.BioChemicalReferralSource With {.ID = ExistingBloodworkReferralSource.ID}
                    BloodworkReferralSource.Name = ExistingBloodworkReferralSource.Name
                    Return BloodworkReferralSource
                End If
            End If

            Return Nothing

        End Operator

        Public Overloads Shared Narrowing Operator CType(ByVal ExistingBloodworkReferralSource As Tormevo.Model.Lookup.BioChemicalReferralSource) As Tormevo.Clinic.ViewModel.Lookup.BioChemicalReferralSource

            If ExistingBloodworkReferralSource IsNot Nothing Then
                ' The wrapper holds this same model instance, so its properties reflect later
                ' changes to it.
                Return New Tormevo.Clinic.ViewModel.Lookup.BioChemicalReferralSource(ExistingBloodworkReferralSource)
            End If

            Return Nothing

        End Operator

    End Class

End Namespace
