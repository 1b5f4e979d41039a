' Represents one row of a subcategory mapping. It pairs a prior food subcategory, loaded once by
' ID in the constructor, with a list of candidate new subcategories and the one the user chooses.
' The candidate list starts empty and is filled by the code that creates the row.
' SelectedNewFoodSubcategory is what the save step reads for each row.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class RebateContractDetailVM : Inherits ViewModelBase

#Region "Constructor"

    Public Sub New(FoodSubcategoryID As Integer)
        ' The prior subcategory is fetched once here, and FoodSubcategoryID and
        ' PriorFoodSubcategory both read from this object.
        m_FoodSubcategory = FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID)
        ' An empty collection is created so callers can add candidates right after construction
        ' without assigning a list.
        m_NewFoodSubcategories = New ThreadSafeObservableCollection(Of FoodSubcategory)

    End Sub

#End Region

#Region "PROPERTIES"

#Region "Model Properties"

    ''' <summary>
    ''' Gets the FoodSubcategoryID
    ''' </summary>
    ''' <value>FoodSubcategoryID</value>
    Public ReadOnly Property FoodSubcategoryID() As Integer
        Get
            ' The ID comes from the loaded object, not from the constructor argument.
            Return m_FoodSubcategory.ID
        End Get
    End Property

    Dim m_FoodSubcategory As FoodSubcategory
    Public ReadOnly Property PriorFoodSubcategory() As FoodSubcategory
        Get
            Return m_FoodSubcategory
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Food subcategory
    ''' </summary>
    ''' <value>Food Subcategories</value>
    Dim m_NewFoodSubcategories As ThreadSafeObservableCollection(Of FoodSubcategory)
    Public Property NewFoodSubcategories() As ThreadSafeObservableCollection(Of FoodSubcategory)
        Get
            Return Me.m_NewFoodSubcategories
        End Get
        Set(ByVal value As ThreadSafeObservableCollection(Of FoodSubcategory))
            m_NewFoodSubcategories = value
            Me.RaisePropertyChanged("NewFoodSubcategories")
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until the user picks a candidate; rows left as Nothing are skipped when
    ''' prescriptions are changed.
    ''' </summary>
    Dim m_SelectedNewFoodSubcategory As FoodSubcategory
    Public Property SelectedNewFoodSubcategory() As FoodSubcategory
        Get
            Return Me.m_SelectedNewFoodSubcategory
        End Get
        Set(ByVal value As FoodSubcategory)
            m_SelectedNewFoodSubcategory = value
            Me.RaisePropertyChanged("SelectedNewFoodSubcategory")
        End Set
    End Property

#End Region


#End Region

End Class
