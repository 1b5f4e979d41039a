' Wraps a NewApplicantPriceAcceptanceMethod model. The constructor stores it in the inherited
' m_LookupBase field without a check, and NewApplicantPriceAcceptanceMethodModel returns that
' field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup

    Public Class NewApplicantPriceAcceptanceMethod
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property NewApplicantPriceAcceptanceMethodModel() As Tormevo.Model.Lookup.NewApplicantPriceAcceptanceMethod
            Get
                Return m_LookupBase
            End Get
        End Property

#End Region
        Public Sub New(ByVal NewApplicantPriceAcceptanceMethodModel As Tormevo.Model.Lookup.NewApplicantPriceAcceptanceMethod)
            m_LookupBase = NewApplicantPriceAcceptanceMethodModel
        End Sub
    End Class
End Namespace
