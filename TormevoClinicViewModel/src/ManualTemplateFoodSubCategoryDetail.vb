' Holds one row pairing a food instrument detail with a food subcategory, and formats its quantity
' and unit of measure from that subcategory. The dates given to the constructor stay fixed for the
' object's life and feed the quantity text.
Imports Tormevo.Model

Public Class ManualTemplateFoodSubCategoryDetail
    Inherits ViewModelBase
#Region "Private variables"
    Private m_FoodInstrumentDetail As FoodInstrumentDetail
    Private m_TemplateFoodSubCategory As FoodSubcategory
    Private m_Quantity As Decimal
    Private m_UOM As String
    Private m_FIDate As Date
    Private m_IssueDate As Date
#End Region

#Region "Properties"

    Public Property FoodInstrumentDetail() As FoodInstrumentDetail
        Get
            Return m_FoodInstrumentDetail
        End Get
        Set(ByVal value As FoodInstrumentDetail)
            m_FoodInstrumentDetail = value
        End Set
    End Property

    Public Property TemplateFoodSubCategory() As FoodSubcategory
        Get
            Return m_TemplateFoodSubCategory
        End Get
        Set(ByVal value As FoodSubcategory)
            m_TemplateFoodSubCategory = value
            RaisePropertyChanged("TemplateFoodSubCategory")
        End Set
    End Property

    Public Property Quantity() As Decimal
        Get
            Return m_Quantity
        End Get
        Set(ByVal value As Decimal)
            m_Quantity = value
            RaisePropertyChanged("Quantity")
        End Set
    End Property

    Public ReadOnly Property QuantityString() As String
        Get
            ' Formats the detail's quantity, not the Quantity property, through the subcategory
            ' using the constructor's dates. TemplateFoodSubCategory and FoodInstrumentDetail must
            ' both be set first, and changing them raises no notice for this text.
            Return TemplateFoodSubCategory.GetQuantityStringbyCategoryCode(m_FoodInstrumentDetail.Quantity, m_FIDate, m_IssueDate)
        End Get
    End Property

    Public Property UOM() As String
        Get
            ' Cash-value fruit and vegetables have no unit, so Nothing is returned; otherwise the
            ' unit comes from the subcategory's category code.
            If TemplateFoodSubCategory.IsFruitAndVegetablesCashValue Then
                Return Nothing
            Else
                Return TemplateFoodSubCategory.GetUnitOfMeasureByCategoryCode
            End If
        End Get
        Set(ByVal value As String)
            m_UOM = value
            RaisePropertyChanged("UOM")
        End Set
    End Property
#End Region

    Public Sub New(ByVal FIDate As Date, ByVal IssueDate As Date)
        m_FIDate = FIDate
        m_IssueDate = IssueDate
    End Sub

End Class
