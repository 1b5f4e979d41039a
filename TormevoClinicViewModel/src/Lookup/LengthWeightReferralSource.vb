' Wraps a LengthWeightReferralSource model and converts both ways between wrapper and model. Going
' to the wrapper wraps the given instance, while going back to the model builds a new model with
' only ID and Name.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class LengthWeightReferralSource
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property LengthWeightReferralSourceModel() As Tormevo.Model.Lookup.LengthWeightReferralSource
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal LengthWeightReferralSourceModel As Tormevo.Model.Lookup.LengthWeightReferralSource)
            m_LookupBase = LengthWeightReferralSourceModel
        End Sub

        ''' <summary>
        ''' Returns Nothing when the wrapper or its stored model is Nothing. Otherwise it returns a
        ''' new model rather than the wrapped one. For example, a wrapper over a model with ID 7
        ''' yields a different model with ID 7 and the same Name, without any other fields.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal ExistingLengthWeightReferralSource As LengthWeightReferralSource) As Tormevo.Model.Lookup.LengthWeightReferralSource
            If ExistingLengthWeightReferralSource Is Nothing OrElse ExistingLengthWeightReferralSource.m_LookupBase Is Nothing Then Return Nothing
            Return New Tormevo.Model.Lookup.LengthWeightReferralSource With {.ID = ExistingLengthWeightReferralSource.ID, .Name = ExistingLengthWeightReferralSource.Name}
        End Operator

        ''' <summary>
        ''' Nothing converts to Nothing. Otherwise the same model instance is wrapped, so changes to
        ''' it are visible through LengthWeightReferralSourceModel.
        ''' </summary>
        Public Shared Narrowing Operator CType(ByVal ExistingLengthWeightReferralSource As Tormevo.Model.Lookup.LengthWeightReferralSource) As LengthWeightReferralSource
            If ExistingLengthWeightReferralSource Is Nothing Then Return Nothing
            Return New LengthWeightReferralSource(ExistingLengthWeightReferralSource)
        End Operator
    End Class
End Namespace
