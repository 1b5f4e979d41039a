' Wraps one FoodIssuanceAggregation for data binding, passing most reads straight through to it.
' Two dates fixed at construction are used only to format the quantity text. Setting Quantity
' writes to the wrapped aggregation and notifies listeners of both quantity properties.
Imports Tormevo.Model

Public Class FoodIssuanceAggregationHelper : Inherits ViewModelBase
    Private m_FoodIssuanceAggregation As FoodIssuanceAggregation
    ''' <summary>
    ''' Both dates are set only in the constructor and are passed, in this order, to QuantityString.
    ''' </summary>
    Private m_AsOfDate As DateTime
    Private m_AsOfIssueDate As DateTime

    Public Sub New(FoodIssuanceAggregation As FoodIssuanceAggregation, AsOfDate As DateTime, AsOfIssueDate As DateTime)
        m_FoodIssuanceAggregation = FoodIssuanceAggregation
        m_AsOfDate = AsOfDate
        m_AsOfIssueDate = AsOfIssueDate
    End Sub

    Public ReadOnly Property FoodIssuanceAggregation As FoodIssuanceAggregation
        Get
            Return m_FoodIssuanceAggregation
        End Get
    End Property

    Public ReadOnly Property FoodCategoryDescription As String
        Get
            Return m_FoodIssuanceAggregation.FoodCategoryDescription
        End Get
    End Property

    Public ReadOnly Property FoodSubCategoryDescription As String
        Get
            Return m_FoodIssuanceAggregation.FoodSubCategoryDescription
        End Get
    End Property

    Public Property Quantity As Decimal
        Get
            Return m_FoodIssuanceAggregation.Quantity
        End Get
        Set(value As Decimal)
            m_FoodIssuanceAggregation.Quantity = value
            ' StringQuantity is derived from the wrapped aggregation on each read, so it is
            ' announced with Quantity; without it, bound text would stay stale after an edit.
            RaisePropertyChanged(New String() {"Quantity", "StringQuantity"})
        End Set
    End Property

    Public ReadOnly Property StringQuantity As String
        Get
            ' Nothing is cached: the text is rebuilt on every get from the wrapped aggregation and
            ' the two stored dates.
            Return m_FoodIssuanceAggregation.QuantityString(m_AsOfDate, m_AsOfIssueDate)
        End Get
    End Property

    Public ReadOnly Property UoM As String
        Get
            Return m_FoodIssuanceAggregation.UoM
        End Get
    End Property

    Public ReadOnly Property FoodSubCategory As FoodSubcategory
        Get
            Return m_FoodIssuanceAggregation.FoodSubCategory
        End Get
    End Property

    Public ReadOnly Property IsOrOptionSelected As Boolean
        Get
            Return m_FoodIssuanceAggregation.IsOrOptionSelected
        End Get
    End Property

    Public ReadOnly Property AlternateFundingSourceID As Integer?
        Get
            Return m_FoodIssuanceAggregation.AlternateFundingSourceID
        End Get
    End Property
End Class
