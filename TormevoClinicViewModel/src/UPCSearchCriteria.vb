' Holds the filter state for a UPC search screen (category, subcategory, manufacturer, UPC code
' and description) along with the lists that feed the category, subcategory and manufacturer
' choices. The lists are loaded once in the constructor. The full subcategory list is kept aside
' so that choosing a category can narrow the visible list without loading it again. Selecting a
' category re-filters the subcategories and tries to keep the current subcategory by its ID, while
' selecting a subcategory loads its pricing tiers. The search command only raises OnSearchClicked,
' so the search itself is done by whoever handles that event.
Imports Tormevo.Model

Public Class UPCSearchCriteria
    Inherits ViewModelBase

    ''' <summary>
    ''' Carries the search command's parameter through to handlers unchanged.
    ''' </summary>
    Public Event OnSearchClicked(e As Object)

    Public Sub New()
        InitializeProperties()
    End Sub

    Private Sub InitializeProperties()
        ' Each lookup result is wrapped in its view-model type before being exposed for binding.
        FoodCategories = FoodCategory.GetAllFoodCategories().Select(Function(fc) New FoodCategoryVM(fc)).ToList()
        ' The full subcategory list gets its own field because FoodSubcategories is later replaced
        ' by filtered copies; at start both refer to the same list instance.
        m_AllFoodSubcategories = FoodSubcategory.GetFoodSubcategories(0).Select(Function(fs) New FoodSubcategoryForUpcVM(fs)).ToList()
        FoodSubcategories = m_AllFoodSubcategories
        Manufacturers = UPC.GetAllFoodManufacturers().Select(Function(m) New ManufacturerVM(m)).ToList()
    End Sub

    Private Sub OnSearch(NavigateTo As Object)
        RaiseEvent OnSearchClicked(NavigateTo)
    End Sub

    Private Sub OnClear(NavigateTo As Object)
        ' The order matters: clearing the category first restores the full subcategory list and
        ' re-selects the still-set subcategory by its ID, so clearing the subcategory afterwards
        ' is what finally leaves it Nothing.
        SelectedFoodCategory = Nothing
        SelectedFoodSubcategory = Nothing
        SelectedManufacturer = Nothing
        UpcDescription = Nothing
        UpcCode = Nothing
    End Sub

    Public Property FoodCategories As IList(Of FoodCategoryVM)
        Get
            Return m_FoodCategories
        End Get
        Set(value As IList(Of FoodCategoryVM))
            m_FoodCategories = value
            RaisePropertyChanged("FoodCategories")
        End Set
    End Property

    Public Property FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
        Get
            Return m_FoodSubcategories
        End Get
        Set(value As IList(Of FoodSubcategoryForUpcVM))
            m_FoodSubcategories = value
            RaisePropertyChanged("FoodSubcategories")
        End Set
    End Property

    Public Property Manufacturers As IList(Of ManufacturerVM)
        Get
            Return m_Manufacturers
        End Get
        Set(value As IList(Of ManufacturerVM))
            m_Manufacturers = value
            RaisePropertyChanged("Manufacturers")
        End Set
    End Property

    Public Property SelectedFoodCategory As FoodCategoryVM
        Get
            Return m_SelectedFoodCategory
        End Get
        Set(value As FoodCategoryVM)
            ' Store manually selected subcategory for checking against updated subcategory list that's filtered by the selected category
            Dim manualSelectedSubcategory As Integer = 0
            If Me.m_SelectedFoodSubcategory IsNot Nothing Then
                manualSelectedSubcategory = Me.m_SelectedFoodSubcategory.ID
            End If
            ' Clearing the category shows all subcategories again, while choosing a category with
            ' the same ID as the current one leaves the visible list as it is.
            If value Is Nothing Then
                FoodSubcategories = m_AllFoodSubcategories
            ElseIf m_SelectedFoodCategory Is Nothing OrElse value.ID <> m_SelectedFoodCategory.ID Then
                ' Matches on the ID of each subcategory's model category and builds a new list, so
                ' the full list is never altered.
                FoodSubcategories = (From fs In m_AllFoodSubcategories
                                     Where fs.FoodSubcategoryModel.FoodCategory.ID = value.ID).ToList()
            End If
            ' Only a positive ID is re-matched, and the search runs against m_FoodSubcategories,
            ' which now holds the list just assigned. For example, with subcategory 7 selected and
            ' a new category chosen, the filtered list is searched for ID 7, and the selection
            ' becomes Nothing if that category has no such subcategory.
            If manualSelectedSubcategory > 0 Then
                SelectedFoodSubcategory = (From s In m_FoodSubcategories Where s.ID = manualSelectedSubcategory).FirstOrDefault
            End If
            ' The backing field is assigned only after the list and the subcategory selection are
            ' settled, so the ID comparison above still sees the previous category.
            m_SelectedFoodCategory = value
            RaisePropertyChanged("SelectedFoodCategory")
        End Set
    End Property

    Public Property SelectedFoodSubcategory As FoodSubcategoryForUpcVM
        Get
            Return m_SelectedFoodSubcategory
        End Get
        Set(value As FoodSubcategoryForUpcVM)
            m_SelectedFoodSubcategory = value
            If value IsNot Nothing Then
                ' Pricing tiers are reloaded for each non-null subcategory; setting Nothing keeps
                ' the tiers from the previous one.
                m_PricingTiers = FoodSubcategoryPricingTier.GetPricingTiersBySubcatID(value.ID)
            End If
            ' Manufacturers is named as well, so bound controls re-read that list whenever the
            ' subcategory changes, even though the list itself is not rebuilt.
            RaisePropertyChanged("SelectedFoodSubcategory", "Manufacturers")
        End Set
    End Property

    Public Property UpcCode As String
        Get
            Return m_UpcCode
        End Get
        Set(value As String)
            ' Input is trimmed, and Nothing stays Nothing.
            m_UpcCode = If(value IsNot Nothing, value.Trim(), value)
            RaisePropertyChanged("SelectedFoodSubcategory", "UpcCode")
        End Set
    End Property

    Public Property UpcDescription As String
        Get
            Return m_UpcDescription
        End Get
        Set(value As String)
            m_UpcDescription = If(value IsNot Nothing, value.Trim(), value)
            RaisePropertyChanged("UpcDescription")
        End Set
    End Property

    Public Property SelectedManufacturer As ManufacturerVM
        Get
            Return m_SelectedManufacturer
        End Get
        Set(value As ManufacturerVM)
            m_SelectedManufacturer = value
            RaisePropertyChanged("SelectedManufacturer")
        End Set
    End Property

    Public ReadOnly Property SearchCommand As System.Windows.Input.ICommand
        Get
            ' A new RelayCommand is created each time this property is read.
            Dim aRelayCommand As New RelayCommand(New System.Action(Of Object)(AddressOf OnSearch))
            Return aRelayCommand
        End Get
    End Property

    Public ReadOnly Property ClearCommand As System.Windows.Input.ICommand
        Get
            Dim aRelayCommand As New RelayCommand(New System.Action(Of Object)(AddressOf OnClear))
            Return aRelayCommand
        End Get
    End Property

    ''' <summary>
    ''' The unfiltered subcategories, loaded once; FoodSubcategories is either this list or a
    ''' filtered copy of it.
    ''' </summary>
    Private m_AllFoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
    Private m_SelectedUpc As UpcVM
    Private m_FoodCategories As IList(Of FoodCategoryVM)
    Private m_FoodSubcategories As IList(Of FoodSubcategoryForUpcVM)
    Private m_Manufacturers As IList(Of ManufacturerVM)
    Private m_SelectedFoodCategory As FoodCategoryVM
    Private m_SelectedFoodSubcategory As FoodSubcategoryForUpcVM
    Private m_UpcCode As String
    Private m_UpcDescription As String
    Private m_SelectedManufacturer As ManufacturerVM
    Private m_PricingTiers As List(Of FoodSubcategoryPricingTier)
    Private m_SelectedPricingTier As FoodSubcategoryPricingTier

End Class
