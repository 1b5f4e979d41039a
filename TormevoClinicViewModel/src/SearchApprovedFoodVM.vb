' Drives a food subcategory search screen: the user enters a category and/or subcategory
' description, runs a search, picks a result and either opens it for editing or navigates back. A
' search sets IsPageLoading and runs the work asynchronously through the base class. The worker
' clears old errors, checks that at least one description is given, queries through a
' FoodSubcategory created in the constructor, and toggles the results list. Modify checks that a
' row is selected and publishes navigation carrying a new MaintainApprovedFoodProductsVM for it.
Imports Tormevo.Framework.BE
Imports Tormevo.Model

''' <summary>
''' View Model class to handle SearchApprovedFood VIEW
''' </summary>
Public Class SearchApprovedFoodVM

	Inherits ViewModelBase

#Region "Member Variables"
	Private m_FoodCategory As FoodCategory
	Private m_MaintainApprovedFoodProductsVM As MaintainApprovedFoodProductsVM
	Private m_FoodSubcategory As FoodSubcategory
	Private m_FoodCategoryDescription As String
	Private m_FoodSubcategoryDescription As String
	Private m_UnitOfMeasure As Lookup.UnitOfMeasure
	Private m_SearchResults As Framework.ThreadSafeObservableCollection(Of FoodSubcategory)
	Public m_SelectedItem As FoodSubcategory
	Private m_IsSearchResultsVisible As Boolean = False

#End Region 'Member Variables	

#Region "Class Properties"

	Public ReadOnly Property FoodSubCategory() As FoodSubcategory
		Get
			Return Me.m_FoodSubcategory
		End Get
	End Property

	Public Property CategoryDescription() As String
		Get
			Return Me.m_FoodCategoryDescription
		End Get
		Set(ByVal value As String)
			' Trims and turns blank input into Nothing, so "  Dairy " is stored as "Dairy" and "
			' " as Nothing, which validation treats as empty.
			If (Not value Is Nothing) Then value = value.Trim()
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			Me.m_FoodCategoryDescription = value
			RaisePropertyChanged("CategoryDescription")
			' Typing in either box removes an earlier "enter a description" error.
			ClearValidationErrors("CategoryDescription")
		End Set
	End Property

	Public Property SubCategoryDescription() As String
		Get
			Return Me.m_FoodSubcategoryDescription
		End Get
		Set(ByVal value As String)
			If (Not value Is Nothing) Then value = value.Trim()
			If String.IsNullOrWhiteSpace(value) Then
				value = Nothing
			End If
			Me.m_FoodSubcategoryDescription = value
			RaisePropertyChanged("SubCategoryDescription")
			' The both-empty error is registered under CategoryDescription, so a subcategory edit
			' clears that same key.
			ClearValidationErrors("CategoryDescription")
		End Set
	End Property	

	''' <summary>
	''' When True, GetSearchResults keeps only subcategories whose IsActiveNow is True.
	''' </summary>
	Public Property ActiveOnly() As Boolean

	Public Property SelectedItem() As FoodSubcategory
		Get
			Return Me.m_SelectedItem
		End Get
		Set(ByVal Value As FoodSubcategory)
			m_SelectedItem = Value
			RaisePropertyChanged("SelectedItem")
			' Picking a row removes the "select an item" error raised by an earlier Modify.
			ClearValidationErrors("SelectedItem")
		End Set
	End Property

	Public ReadOnly Property IsReadOnly() As Boolean
		Get
			Return SecurityManager.IsReadOnly(Security.ApplicationFeature.FoodCategoriesSubcategories, False)
		End Get
	End Property

	''' <summary>
	''' Always False and ignores assignments, so this page is never put in read-only mode through
	''' the base property.
	''' </summary>
	Public Overrides Property PageIsReadOnly As Boolean
		Set(value As Boolean)
		End Set
		Get
			Return False
		End Get
	End Property
#End Region 'Class Properties

#Region "ICommand Properties"

	Public ReadOnly Property ModifyCommand As System.Windows.Input.ICommand
		Get
			' CanExecute requires modify access to food categories/subcategories, a separate check
			' from the search access used by SearchCommand.
			Return New RelayCommand(AddressOf OnModify, AddressOf ModifyCommand_CanExecute)
		End Get
	End Property

	Public ReadOnly Property SearchCommand() As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnSearch, Function() SecurityManager.HasAccess(Security.ApplicationFeature.FoodCategoriesSubcategories, True))
		End Get
	End Property

	Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
		Get
			Return New RelayCommand(AddressOf OnCancel)
		End Get
	End Property

#End Region 'ICommand Properties

#Region "ICommand Methods"

	Private Sub OnSearch(NavigateTo As Object)
		IsPageLoading = True
		' OnThreadedSearch receives the command parameter and is the step that sets IsPageLoading
		' back to False.
		StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {New Tuple(Of Action(Of Object), Object)(AddressOf OnThreadedSearch, NavigateTo)})
	End Sub

	''' <summary>
	''' On Search. 
	''' </summary>
	Private Sub OnThreadedSearch(Obj As Object)
		' Errors are cleared before validating so an error from a previous search does not block
		' this one.
		ClearAllValidationErrors()
		Validate("CategoryDescription")
		Me.IsSearchResultsVisible = False
		' IsValid is inherited and reflects the errors Validate just added.
		If Me.IsValid Then IsValidationErrorSummaryVisible = False
		If Me.IsValid Then
			GetSearchResults()

			' An empty result keeps the list hidden and posts an informational message rather than
			' a validation error.
			If Me.SearchResults Is Nothing Or Me.SearchResults.Count = 0 Then
				PostStatusMessage(StringTable.SearchApprovedFood.EmptyResult, Events.StatusMessageTypeEnum.Informational)
				Me.IsSearchResultsVisible = False
			ElseIf Me.SearchResults.Count >= 1 Then
				Me.IsSearchResultsVisible = True
			End If
		Else
			IsValidationErrorSummaryVisible = True
		End If
		IsPageLoading = False
	End Sub

	Private Function ModifyCommand_CanExecute(sender As Object) As Boolean
		Return SecurityManager.HasAccess(Security.ApplicationFeature.FoodCategoriesSubcategoriesModify, True)
	End Function

	Private Sub OnModify(NavigateTo As Object)

		' Adds an error only when no row is selected; a selected row goes straight to navigation
		' below.
		Validate("SelectedItem")

		If Me.IsValid Then IsValidationErrorSummaryVisible = False

		If Me.IsValid Then
			'The picks a recored, the selected ID will show up from the result
			'Then, it routes to create view, just like it would from upc update
			EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload() With {
																										.View = "MaintainApprovedFoodProductsView",
																										.ViewModel = New MaintainApprovedFoodProductsVM(SelectedItem)
																										})
		End If
	End Sub

	Private Sub OnCancel(NavigateTo As Object)
		' Navigates back with Nothing as the payload.
		EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
	End Sub

#End Region 'ICommand Methods

#Region "Public Properties"

	Public Property SearchResults() As Framework.ThreadSafeObservableCollection(Of FoodSubcategory)
		Get
			Return m_SearchResults
		End Get
		Set(value As Framework.ThreadSafeObservableCollection(Of FoodSubcategory))
			m_SearchResults = value
			RaisePropertyChanged("SearchResults")
		End Set
	End Property

	Public Property IsSearchResultsVisible As Boolean
		Get
			Return m_IsSearchResultsVisible
		End Get
		Set(value As Boolean)
			m_IsSearchResultsVisible = value
			RaisePropertyChanged("IsSearchResultsVisible")
		End Set
	End Property

	Public Sub GetSearchResults()
		' Searches through the FoodSubcategory made in the constructor, passing both descriptions
		' (either may be Nothing), and sorts by Description.
		Dim AllSearchResults = Me.m_FoodSubcategory.SearchFoodByName(CategoryDescription, SubCategoryDescription).OrderBy(Function(o) o.Description)
		If ActiveOnly Then
			' Example: sorted results Apple (active) and Bean (inactive) become just Apple when
			' ActiveOnly is True.
			AllSearchResults = AllSearchResults.Where(Function(_Subcat) _Subcat.IsActiveNow).OrderBy(Function(o) o.Description)
		End If
		' Each search replaces the collection, and the setter's notification makes the bound list
		' rebind.
		Me.SearchResults = New Framework.ThreadSafeObservableCollection(Of FoodSubcategory)(AllSearchResults)
	End Sub
#End Region 'Public Properties

#Region "Constructors"

	Public Sub New()
		Me.m_FoodCategory = New FoodCategory
		' Created here so GetSearchResults always has an instance to search through;
		' FoodSubCategory exposes this same object.
		Me.m_FoodSubcategory = New FoodSubcategory
		SelectedItem = Nothing
		HelpLink = Help.Manage_Food_Subcategory 'FOOD_C07_M06: Manage food categories/subcategories
	End Sub

#End Region 'Constructors

#Region "Private Methods"

	''' <summary>
	''' Validate
	''' </summary>
	Private Sub Validate(propertyName As String)
		If String.Equals(propertyName, "CategoryDescription") Then

			' Adds an error only when both descriptions are empty; for example, category Nothing
			' with subcategory "Milk" passes.
			If String.IsNullOrEmpty(SubCategoryDescription) And String.IsNullOrEmpty(CategoryDescription) Then
				AddValidationError(propertyName,
											StringTable.SearchApprovedFood.Description,
											MessageType.Erratum)
				IsValidationErrorSummaryVisible = True
			End If
		ElseIf String.Equals(propertyName, "SelectedItem") Then
			' Any other propertyName adds no error.
			If SelectedItem Is Nothing Then
				AddValidationError(propertyName,
											StringTable.SearchApprovedFood.SelectItem,
											MessageType.Erratum)
				IsValidationErrorSummaryVisible = True
			End If
		End If
	End Sub
#End Region
	
End Class
