' Wraps an ExpenseRevenueCategory model. The constructor stores it in the inherited m_LookupBase
' field without a check, and ExpenseRevenueCategoryModel returns that field.
Imports Tormevo.Clinic.Model.Lookup
Imports Tormevo.Model.Lookup
Imports Tormevo.Utility.Interfaces

Namespace Lookup
    Public Class ExpenseRevenueCategory
        Inherits LookupBase

#Region " Properties "

        Public ReadOnly Property ExpenseRevenueCategoryModel As Tormevo.Model.Lookup.ExpenseRevenueCategory
            Get
                Return m_LookupBase
            End Get
        End Property
#End Region
        Public Sub New(ByVal ExpenseRevenueCategoryModel As Tormevo.Model.Lookup.ExpenseRevenueCategory)
            m_LookupBase = ExpenseRevenueCategoryModel
        End Sub
    End Class
End Namespace
