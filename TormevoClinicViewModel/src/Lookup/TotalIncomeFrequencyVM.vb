' Wraps a TotalIncomeFrequency model. The constructor stores it in the inherited m_LookupBase
' field without a check, and TotalIncomeFrequencyModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class TotalIncomeFrequencyVM
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property TotalIncomeFrequencyModel() As Tormevo.Model.Lookup.TotalIncomeFrequency
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal TotalIncomeFrequencyModel As Tormevo.Model.Lookup.TotalIncomeFrequency)
            m_LookupBase = TotalIncomeFrequencyModel
        End Sub
    End Class
End Namespace
