' Wraps an expense/revenue category lookup so its Name can be bound for display while the lookup
' stays reachable through ExpenseRevenueCategoryVM. Name reads through on every access, so
' wrapping Nothing throws when Name is read.
Imports Tormevo.Model

Public Class ExpenseRevenueCategoryHelperClass
    Private m_ExpenseRevenueCategory As Lookup.ExpenseRevenueCategory
    Public ReadOnly Property ExpenseRevenueCategoryVM As Lookup.ExpenseRevenueCategory
        Get
            Return m_ExpenseRevenueCategory
        End Get
    End Property

    Public Sub New(ExpenseRevenueCategory As Lookup.ExpenseRevenueCategory)
        m_ExpenseRevenueCategory = ExpenseRevenueCategory
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return m_ExpenseRevenueCategory.Name
        End Get
    End Property

End Class
