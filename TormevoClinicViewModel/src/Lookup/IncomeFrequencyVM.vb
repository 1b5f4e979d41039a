' Wraps an IncomeFrequency model. The constructor stores it in the inherited m_LookupBase field
' without a check, and IncomeFrequencyModel returns whatever that field holds.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class IncomeFrequencyVM
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property IncomeFrequencyModel() As Tormevo.Model.Lookup.IncomeFrequency
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal IncomeFrequencyModel As Tormevo.Model.Lookup.IncomeFrequency)
            m_LookupBase = IncomeFrequencyModel
        End Sub
    End Class
End Namespace
