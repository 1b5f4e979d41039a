' Backs a maintenance screen for nutrition education topics. It loads every topic into a grid
' list, lets the user pick a row to edit or start a blank one, and writes the result through the
' topic model's own save call. Selecting a row copies the topic's fields, methods, WIC categories
' and provider links into the editing properties, splitting each lookup list into an available
' part and a selected part. Observed selection collections switch the online provider section on
' or off. Filter and search settings rebuild the shown list from an unfiltered copy, and
' validation errors are kept per property name through the base class.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
''' <summary>
''' The add/update command runs Validate first and calls Save only when it passes. The row selection
''' drives the rest: Nothing means a new topic is being entered, and a row means that topic is being
''' edited in place.
''' </summary>
Public Class NutritionEducationTopicMaintanace
    Inherits ViewModelBase
    Implements ISavable

#Region "Private fields"
    ''' <summary>
    ''' Holds the WIC categories still available to pick. After a row is loaded, this is the full
    ''' lookup list minus the categories the topic already has.
    ''' </summary>
    Private m_WICCategories As New ObservableCollection(Of Object)
    ''' <summary>
    ''' Stays Nothing until the getter creates it or a row is loaded. It is also set back to Nothing
    ''' for family topics and by the clear command.
    ''' </summary>
    Private m_SelectedWICCategories As ObservableCollection(Of Object)
    ''' <summary>
    ''' Like the category selection, this is created lazily by the getter or rebuilt when a row is
    ''' loaded. The CollectionChanged handler on it drives the visibility of the online provider
    ''' section.
    ''' </summary>
    Private m_SelectedTopicMethods As ObservableCollection(Of Object)
    ''' <summary>
    ''' Holds the methods still available to pick. It is rebuilt by removing the loaded topic's own
    ''' methods from the configured method list.
    ''' </summary>
    Private m_TopicMethods As ObservableCollection(Of Object)

    ''' <summary>
    ''' Holds only active providers, because it is always filled from GetOnlineProviders or from
    ''' m_ActiveProviders.
    ''' </summary>
    Private m_Providers As New List(Of NutritionalEducationProvider)
    Private m_SelectedTopicType As Lookup.NutritionEducationType
    ''' <summary>
    ''' Child view model for the provider maintenance popup. A new instance is created each time the
    ''' popup is opened.
    ''' </summary>
    Private m_TopicOnlineProviderVM As NutritionEducationOnlineProviderMaintanace

    Private m_Subject As String
    Private m_Description As String
    Private m_IsFamilyTopic As Boolean
    Private m_OnlineProviderVisible As Boolean

    ''' <summary>
    ''' The list actually bound to the grid. CombineTopicsBasedOnFilter replaces it with a fresh
    ''' collection each time a filter or the search changes.
    ''' </summary>
    Private m_NutritionEducationTopicMaintenanceDetails As ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)
    Private m_SelectedNutritionEducationTopicMaintenanceDetail As NutritionEducationTopicMaintenanceDetail
    ''' <summary>
    ''' The unfiltered list that every filter pass starts from. It is a separate object from the
    ''' bound collection, so Save must add a new topic to both.
    ''' </summary>
    Private m_OriginalNutritionEducationTopicMaintenanceDetails As New List(Of NutritionEducationTopicMaintenanceDetail)

    ''' <summary>
    ''' True until a row is loaded. It decides whether switching IsFamilyTopic throws away the
    ''' current category selection.
    ''' </summary>
    Private m_IsNewTopic As Boolean
    Private m_IsActive As Boolean
    ''' <summary>
    ''' Cache of the active providers from the last load. It is used to restore Providers after the
    ''' method selection changes or the editor is cleared.
    ''' </summary>
    Private m_ActiveProviders As New List(Of NutritionalEducationProvider)

    ''' <summary>
    ''' The provider row waiting for the user to confirm deletion in the message box callback.
    ''' </summary>
    Private m_ProviderVM As NutritionEducationProviderVM
    Private m_ExternalCode As String
    Private m_SelectedProvider As NutritionalEducationProvider
    ''' <summary>
    ''' The provider links of the topic being edited. Each entry pairs a provider with an external
    ''' code, and Save turns these entries into topic provider records.
    ''' </summary>
    Private m_ProvidersList As New ObservableCollection(Of NutritionEducationProviderVM)
    ''' <summary>
    ''' When a row here is selected, the add command edits that row instead of appending a new one.
    ''' </summary>
    Private m_SelectedProvidersList As NutritionEducationProviderVM
    Private m_ExternalCodeVisible As Boolean
    Private m_SearchSubject As String
    ''' <summary>
    ''' Together with the next two flags, these filter checkboxes feed CombineTopicsBasedOnFilter.
    ''' </summary>
    Private m_IsFamilyChecked As Boolean
    Private m_IsIndividualChecked As Boolean
    Private m_IsClassChecked As Boolean

#End Region
    Public Property WICCategories As ObservableCollection(Of Object)
        Set(value As ObservableCollection(Of Object))
            m_WICCategories = value
            RaisePropertyChanged("WICCategories")
        End Set
        Get
            Return m_WICCategories
        End Get
    End Property
    ''' <summary>
    ''' An empty category selection counts as an error only for non-family topics. A collection
    ''' assigned through this setter gets no CollectionChanged handler; only the getter's lazily
    ''' made collection and the ones built when a row is loaded get one.
    ''' </summary>
    Public Property SelectedWICCategories As ObservableCollection(Of Object)
        Set(value As ObservableCollection(Of Object))
            m_SelectedWICCategories = value
            Me.ClearValidationErrors("SelectedWICCategories")
            If ((Not m_IsFamilyTopic) AndAlso (m_SelectedWICCategories Is Nothing OrElse m_SelectedWICCategories.Count <= 0)) Then
                AddValidationError("SelectedWICCategories", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.WICCategory, MessageType.Erratum)
            End If
            RaisePropertyChanged("SelectedWICCategories")
        End Set
        Get
            ' Creating the collection on first read means bindings and Validate never see Nothing
            ' here. Attaching the handler at that point lets later picks mark the page dirty.
            If m_SelectedWICCategories Is Nothing Then
                m_SelectedWICCategories = New ObservableCollection(Of Object)()
                AddHandler m_SelectedWICCategories.CollectionChanged, AddressOf OnSelectedWICCategoriesCollectionChanged
            End If
            Return m_SelectedWICCategories
        End Get
    End Property
    ''' <summary>
    ''' At least one method is always required, whatever the topic type or family flag.
    ''' </summary>
    Public Property SelectedTopicMethods As ObservableCollection(Of Object)
        Set(value As ObservableCollection(Of Object))
            m_SelectedTopicMethods = value
            Me.ClearValidationErrors("SelectedTopicMethods")
            If (m_SelectedTopicMethods Is Nothing Or m_SelectedTopicMethods.Count <= 0) Then
                AddValidationError("SelectedTopicMethods", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.TopicMethod, MessageType.Erratum)
            End If
            RaisePropertyChanged("SelectedTopicMethods")
        End Set
        Get
            ' A lazily made empty collection gets the handler, so the first method picked can
            ' switch on the online provider section.
            If m_SelectedTopicMethods Is Nothing Then
                m_SelectedTopicMethods = New ObservableCollection(Of Object)()
                AddHandler m_SelectedTopicMethods.CollectionChanged, AddressOf OnSelectedTopicMethodsCollectionChanged
            End If
            Return m_SelectedTopicMethods
        End Get
    End Property
    Public Property TopicMethods As ObservableCollection(Of Object)
        Set(value As ObservableCollection(Of Object))
            m_TopicMethods = value
            RaisePropertyChanged("TopicMethods")
        End Set
        Get
            Return m_TopicMethods
        End Get
    End Property

    ''' <summary>
    ''' A topic type is required. When a row is loaded, a new lookup wrapper is built from the
    ''' model's type rather than being taken from a shared list.
    ''' </summary>
    Public Property SelectedTopicType As Lookup.NutritionEducationType
        Set(value As Lookup.NutritionEducationType)
            m_SelectedTopicType = value
            Me.ClearValidationErrors("SelectedTopicType")
            If (m_SelectedTopicType Is Nothing) Then
                AddValidationError("SelectedTopicType", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.TopicType, MessageType.Erratum)
            End If
            RaisePropertyChanged("SelectedTopicType")
        End Set
        Get
            Return m_SelectedTopicType
        End Get
    End Property

    Public Property TopicOnlineProviderVM As NutritionEducationOnlineProviderMaintanace
        Set(value As NutritionEducationOnlineProviderMaintanace)
            m_TopicOnlineProviderVM = value
            RaisePropertyChanged("TopicOnlineProviderVM")
        End Set
        Get
            Return m_TopicOnlineProviderVM
        End Get
    End Property

    ''' <summary>
    ''' Any assignment marks the page dirty, even one that sets the same text again. Both Nothing
    ''' and an empty string record the Subject error.
    ''' </summary>
    Public Property Subject As String
        Set(value As String)
            m_Subject = value : Me.PageIsDirty = True
            Me.ClearValidationErrors("Subject")
            If (String.IsNullOrEmpty(m_Subject)) Then
                AddValidationError("Subject", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Subject, MessageType.Erratum)
            End If
            RaisePropertyChanged("Subject")
        End Set
        Get
            Return m_Subject
        End Get
    End Property
    ''' <summary>
    ''' This follows the same rule as Subject: the page is marked dirty, and an empty description is
    ''' an error.
    ''' </summary>
    Public Property Description As String
        Set(value As String)
            m_Description = value : Me.PageIsDirty = True
            Me.ClearValidationErrors("Description")
            If (String.IsNullOrEmpty(m_Description)) Then
                AddValidationError("Description", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Description, MessageType.Erratum)
            End If
            RaisePropertyChanged("Description")
        End Set
        Get
            Return m_Description
        End Get
    End Property
    ''' <summary>
    ''' The category error is cleared in both directions, and Validate checks again for categories
    ''' when the topic is not a family topic. For an unsaved topic, dropping the selection makes the
    ''' getter hand out a new empty collection. A loaded topic keeps its categories until Save,
    ''' where family topics get an empty category list.
    ''' </summary>
    Public Property IsFamilyTopic As Boolean
        Set(value As Boolean)
            m_IsFamilyTopic = value
            If (m_IsNewTopic) Then
                m_SelectedWICCategories = Nothing : RaisePropertyChanged("SelectedWICCategories")
            End If
            RaisePropertyChanged("SelectedWICCategories")
            Me.ClearValidationErrors("SelectedWICCategories")
            Me.PageIsDirty = True
            RaisePropertyChanged("IsFamilyTopic")
        End Set
        Get
            Return m_IsFamilyTopic
        End Get
    End Property
    Public Property OnlineProviderVisible As Boolean
        Set(value As Boolean)
            m_OnlineProviderVisible = value
            RaisePropertyChanged("OnlineProviderVisible")
        End Set
        Get
            Return m_OnlineProviderVisible
        End Get
    End Property

    ''' <summary>
    ''' Filtering replaces this whole collection through the field, so bindings refresh only from
    ''' the change notice raised afterwards.
    ''' </summary>
    Public Property NutritionEducationTopicMaintenanceDetails As ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)
        Set(value As ObservableCollection(Of NutritionEducationTopicMaintenanceDetail))
            m_NutritionEducationTopicMaintenanceDetails = value
            RaisePropertyChanged("NutritionEducationTopicMaintenanceDetails")
        End Set
        Get
            Return m_NutritionEducationTopicMaintenanceDetails
        End Get
    End Property
    ''' <summary>
    ''' A non-Nothing row is copied into the editor. Nothing only clears the selection and leaves
    ''' the editor fields as they were; the clear command resets those fields itself.
    ''' </summary>
    Public Property SelectedNutritionEducationTopicMaintenanceDetail As NutritionEducationTopicMaintenanceDetail
        Set(value As NutritionEducationTopicMaintenanceDetail)
            m_SelectedNutritionEducationTopicMaintenanceDetail = value
            If value IsNot Nothing Then OnSelectedNutritionEducationTopicChanged(value)
            RaisePropertyChanged("SelectedNutritionEducationTopicMaintenanceDetail")
        End Set
        Get
            Return m_SelectedNutritionEducationTopicMaintenanceDetail
        End Get
    End Property

    ''' <summary>
    ''' The button caption depends only on whether a row is selected. That same test decides between
    ''' insert and update in Save.
    ''' </summary>
    Public ReadOnly Property NutritionEducationTopicDetailSaveButtonTitle As String
        Get
            Return If(m_SelectedNutritionEducationTopicMaintenanceDetail IsNot Nothing, "Update", "Add")
        End Get
    End Property

    ''' <summary>
    ''' This is the inverse of the selection test behind the button caption. It is raised together
    ''' with that caption whenever the selection changes.
    ''' </summary>
    Public ReadOnly Property IsNutritioEducationClassDetailsInAddMode As Boolean
        Get
            Return If(m_SelectedNutritionEducationTopicMaintenanceDetail IsNot Nothing, False, True)
        End Get
    End Property
    Public ReadOnly Property IsNewTopic As Boolean
        Get
            Return m_IsNewTopic
        End Get
    End Property

    ''' <summary>
    ''' A new topic is always saved as active whatever this holds. Only the update path copies
    ''' IsActive to the model.
    ''' </summary>
    Public Property IsActive As Boolean
        Get
            Return m_IsActive
        End Get
        Set(value As Boolean)
            m_IsActive = value
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    ''' <summary>
    ''' The required-code check and the uniqueness check both run on each change. The uniqueness
    ''' check reads every topic from the data service each time, so typing a code causes one service
    ''' call per assignment.
    ''' </summary>
    Public Property ExternalCode As String
        Get
            Return m_ExternalCode
        End Get
        Set(value As String)
            m_ExternalCode = value
            Me.PageIsDirty = True
            ValidateProvidersList("ExternalCode")
            ValidateProvidersList("ProviderExternalCodeInUse")
            RaisePropertyChanged("ExternalCode")
        End Set
    End Property
    Public Property Providers As List(Of NutritionalEducationProvider)
        Get
            Return m_Providers
        End Get
        Set(value As List(Of NutritionalEducationProvider))
            m_Providers = value
            RaisePropertyChanged("Providers")
        End Set
    End Property
    ''' <summary>
    ''' Only integrated providers show an external code. Choosing a provider that is not integrated
    ''' wipes m_ExternalCode through the field, so no ExternalCode setter logic runs. The three
    ''' checks then run against the new provider.
    ''' </summary>
    Public Property SelectedProvider As NutritionalEducationProvider
        Get
            Return m_SelectedProvider
        End Get
        Set(value As NutritionalEducationProvider)
            m_SelectedProvider = value
            If Not m_SelectedProvider Is Nothing AndAlso m_SelectedProvider.IsIntegrated Then
                m_ExternalCodeVisible = True
            Else
                m_ExternalCodeVisible = False
                m_ExternalCode = Nothing
            End If
            ValidateProvidersList("SelectedProvider")
            ValidateProvidersList("ExternalCode")
            ValidateProvidersList("ProviderNameIsInUse")
            RaisePropertyChanged("SelectedProvider", "ExternalCodeVisible", "ExternalCode")
        End Set
    End Property
    ''' <summary>
    ''' The at-least-one-provider rule applies only while OnlineProviderVisible is true. Callers
    ''' must set the visibility before assigning the list for the check to see the right state.
    ''' </summary>
    Public Property ProvidersList As ObservableCollection(Of NutritionEducationProviderVM)
        Get
            Return m_ProvidersList
        End Get
        Set(value As ObservableCollection(Of NutritionEducationProviderVM))
            m_ProvidersList = value
            Me.ClearValidationErrors("ProvidersList")
            If OnlineProviderVisible Then
                If m_ProvidersList Is Nothing OrElse Not m_ProvidersList.Count > 0 Then
                    AddValidationError("ProvidersList", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Provider, MessageType.Erratum)
                End If
            End If
            RaisePropertyChanged("ProvidersList")
        End Set
    End Property
    ''' <summary>
    ''' The external code is copied into the field before SelectedProvider is assigned. This order
    ''' matters because the provider setter reads m_ExternalCode in its checks and clears it for
    ''' providers that are not integrated. The provider is looked up by ID among active providers,
    ''' so a link to an inactive provider leaves SelectedProvider as Nothing.
    ''' </summary>
    Public Property SelectedProvidersList As NutritionEducationProviderVM
        Get
            Return m_SelectedProvidersList
        End Get
        Set(value As NutritionEducationProviderVM)
            m_SelectedProvidersList = value
            If m_SelectedProvidersList IsNot Nothing Then
                m_ExternalCode = m_SelectedProvidersList.ExternalCode
                SelectedProvider = Providers.Where(Function(_item) _item.ID = m_SelectedProvidersList.NutritionalEducationProviderModel.ID).SingleOrDefault()
            Else
                ' Clearing works through the fields, so none of the provider checks run when the
                ' selection is removed.
                m_ExternalCode = Nothing : m_SelectedProvider = Nothing
                RaisePropertyChanged("SelectedProvider")
            End If
            RaisePropertyChanged("SelectedProvidersList", "ExternalCode")

        End Set
    End Property
    Public Property ExternalCodeVisible As Boolean
        Get
            Return m_ExternalCodeVisible
        End Get
        Set(value As Boolean)
            m_ExternalCodeVisible = value
            RaisePropertyChanged("ExternalCodeVisible")
        End Set
    End Property

    ''' <summary>
    ''' Each change rebuilds the grid list at once and drops the row selection. The editor fields
    ''' stay as they were.
    ''' </summary>
    Public Property SearchSubject As String
        Get
            Return m_SearchSubject
        End Get
        Set(value As String)
            m_SearchSubject = value
            CombineTopicsBasedOnFilter()
            RaisePropertyChanged("SearchSubject")
        End Set
    End Property
    ''' <summary>
    ''' This and the next two checkbox setters work the same way: they store the flag and refilter
    ''' straight away.
    ''' </summary>
    Public Property IsFamilyChecked As Boolean
        Get
            Return m_IsFamilyChecked
        End Get
        Set(value As Boolean)
            m_IsFamilyChecked = value
            CombineTopicsBasedOnFilter()
            RaisePropertyChanged("IsFamilyChecked")
        End Set
    End Property
    Public Property IsIndividualChecked As Boolean
        Get
            Return m_IsIndividualChecked
        End Get
        Set(value As Boolean)
            m_IsIndividualChecked = value
            CombineTopicsBasedOnFilter()
            RaisePropertyChanged("IsIndividualChecked")
        End Set
    End Property
    Public Property IsClassChecked As Boolean
        Get
            Return m_IsClassChecked
        End Get
        Set(value As Boolean)
            m_IsClassChecked = value
            CombineTopicsBasedOnFilter()
            RaisePropertyChanged("IsClassChecked")
        End Set
    End Property
    ''' <summary>
    ''' The constructor fills the lookup lists from ConfigurationVM, loads the active providers, and
    ''' wraps every stored topic in a detail object for the grid.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' The ObservableCollection constructor copies the lookup items, so removing entries from
        ' TopicMethods or WICCategories later does not change ConfigurationVM.
        m_TopicMethods = New ObservableCollection(Of Object)(ConfigurationVM.NutritionEducationMethod)
        m_WICCategories = New ObservableCollection(Of Object)(ConfigurationVM.WicCategories)
        m_Providers = GetOnlineProviders()
        m_IsNewTopic = True

        ' figure out the nutrition education topics here
        Dim _topics As IList(Of NutritionEducationTopic) = NutritionEducationTopic.GetNutritionEducationTopics()
        Dim _nutritionEducationTopicMaintanceDetails As New List(Of NutritionEducationTopicMaintenanceDetail)
        For Each t As NutritionEducationTopic In _topics
            Dim thisTopic As New NutritionEducationTopicMaintenanceDetail(t)
            _nutritionEducationTopicMaintanceDetails.Add(thisTopic)
        Next

        m_NutritionEducationTopicMaintenanceDetails = New ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)(_nutritionEducationTopicMaintanceDetails)
        ' The bound collection was built as a copy of this list, so the two are separate objects
        ' that share the same detail items.
        m_OriginalNutritionEducationTopicMaintenanceDetails = _nutritionEducationTopicMaintanceDetails
        ' Construction sets no editor fields through their setters, so the screen starts clean.
        Me.PageIsDirty = False
        RaisePropertyChanged("NutritionEducationTopicMaintenanceDetails")
        Me.HelpLink = Help.Maintain_Nutrition_Education_Topics
    End Sub

    ''' <summary>
    ''' Fields are written directly so the setters do not mark the page dirty or run their checks;
    ''' one change notice at the end refreshes the view. Example: if the configured methods have IDs
    ''' 1 to 4 and the topic links 2 and 4, the selected list becomes [2, 4] and TopicMethods
    ''' becomes [1, 3].
    ''' </summary>
    Private Sub OnSelectedNutritionEducationTopicChanged(TopicDetail As NutritionEducationTopicMaintenanceDetail)
        Me.ClearAllValidationErrors()
        Me.m_IsNewTopic = False
        m_Subject = TopicDetail.Subject
        m_Description = TopicDetail.Description
        m_IsFamilyTopic = TopicDetail.IsFamilyTopic
        m_IsActive = TopicDetail.IsActive
        m_SelectedTopicType = New Lookup.NutritionEducationType(TopicDetail.NutritionEducationTopicModel.Type)
        Dim _topicMethods = New ObservableCollection(Of Object)(ConfigurationVM.NutritionEducationMethod)
        Dim _selectedTopicMethods As New ObservableCollection(Of Object)
        For Each TM As NutritionEducationTopicMethod In TopicDetail.NutritionEducationTopicModel.NutritionEducationTopicMethods
            Dim _methodID As Integer = TM.MethodID
            ' SingleOrDefault expects at most one configured method per ID.
            Dim _method As Lookup.Method = ConfigurationVM.NutritionEducationMethod.Where(Function(_TopicMethod) _TopicMethod.ID = _methodID).Select(Function(_S) _S).SingleOrDefault
            _selectedTopicMethods.Add(_method)
            ' The match is found in the local copy, so removing it changes only the available list
            ' shown for this topic.
            Dim _uiMethod = _topicMethods.FirstOrDefault(Function(_uiT) DirectCast(_uiT, Lookup.Method).ID = _methodID)
            _topicMethods.Remove(_uiMethod)

        Next

        TopicMethods = New ObservableCollection(Of Object)(_topicMethods)
        ' The selection is built from a finished list and the handler is attached afterwards.
        ' Because of that, loading raises no CollectionChanged events and does not switch the
        ' provider section or the dirty flag.
        m_SelectedTopicMethods = New ObservableCollection(Of Object)(_selectedTopicMethods)
        AddHandler m_SelectedTopicMethods.CollectionChanged, AddressOf OnSelectedTopicMethodsCollectionChanged
        ' The provider section is visible when any loaded method's name equals the online method's
        ' string value. The loop stops at the first match.
        If (m_SelectedTopicMethods.Count > 0) Then
            For Each _item In m_SelectedTopicMethods
                Dim _method = DirectCast(_item, Lookup.Method)
                If (_method.Name = AppointmentModule.NutritionEducationMethod.Online.StringValue) Then
                    m_OnlineProviderVisible = True : Exit For
                Else
                    m_OnlineProviderVisible = False
                End If
            Next
        Else
            m_OnlineProviderVisible = False
        End If

        ' Family topics keep no categories in the editor, so the full category lookup is shown as
        ' available and the selection is cleared.
        If Not m_IsFamilyTopic Then
            Dim _wicCategory = New ObservableCollection(Of Object)(ConfigurationVM.WicCategories)
            Dim _selectedwIcCategories As New ObservableCollection(Of Object)
            For Each WC As NutritionEducationTopicCategory In TopicDetail.NutritionEducationTopicModel.NutritionEducationTopicCategories
                Dim _categoryID As Integer = WC.ctWICCategoryID
                Dim _category As Lookup.WicCategory = ConfigurationVM.WicCategories.Where(Function(_TopicMethod) _TopicMethod.ID = _categoryID).Select(Function(_S) _S).SingleOrDefault
                _selectedwIcCategories.Add(_category)
                Dim _uiWICCategory = _wicCategory.FirstOrDefault(Function(_uiT) DirectCast(_uiT, Lookup.WicCategory).ID = _categoryID)
                _wicCategory.Remove(_uiWICCategory)

            Next

            ' This uses the same split as the methods: configured categories minus the topic's
            ' own, with a handler attached only after the selection is built.
            WICCategories = New ObservableCollection(Of Object)(_wicCategory)
            m_SelectedWICCategories = New ObservableCollection(Of Object)(_selectedwIcCategories)
            AddHandler m_SelectedWICCategories.CollectionChanged, AddressOf OnSelectedWICCategoriesCollectionChanged
        Else
            WICCategories = New ObservableCollection(Of Object)(ConfigurationVM.WicCategories)
            m_SelectedWICCategories = Nothing
        End If
        ' Each stored provider link becomes an editable row that carries the provider and the
        ' external code of that link.
        Dim onlineprovider As New ObservableCollection(Of NutritionEducationProviderVM)
        For Each _provider As NutritionEducationTopicProvider In TopicDetail.NutritionEducationTopicModel.NutritionEducationTopicProviders
            Dim _nUTProviderVM As New NutritionEducationProviderVM(_provider.Provider, _provider.ExternalCode)
            onlineprovider.Add(_nUTProviderVM)
        Next
        ' The list goes through its setter after m_OnlineProviderVisible has been settled above.
        ' Because of that order, the empty-list error is recorded only when the topic has the
        ' online method.
        ProvidersList = New ObservableCollection(Of NutritionEducationProviderVM)(onlineprovider)
        ' Assigning Nothing through the setter also clears the provider and code fields, so no
        ' earlier provider edit stays behind for the new row.
        Me.SelectedProvidersList = Nothing
        RaisePropertyChanged("Subject", "Description", "IsFamilyTopic", "SelectedTopicType", "SelectedTopicMethods", "SelectedWICCategories", "NutritionEducationTopicDetailSaveButtonTitle", "IsNutritioEducationClassDetailsInAddMode", "IsNewTopic", "IsActive", "OnlineProviderVisible")
    End Sub

    ''' <summary>
    ''' Every stored provider is fetched and only the active ones are kept. The same list object is
    ''' cached in m_ActiveProviders and returned, so callers holding m_Providers share it with the
    ''' cache.
    ''' </summary>
    Private Function GetOnlineProviders() As List(Of Model.NutritionalEducationProvider)
        Dim ProviderList As New List(Of Model.NutritionalEducationProvider)
        ProviderList = Model.NutritionalEducationProvider.GetNutritionEducationProviders()
        m_ActiveProviders = ProviderList.Where(Function(_item) _item.IsActive).ToList()
        Return m_ActiveProviders
    End Function

    ''' <summary>
    ''' The row selection decides between insert and update. An insert builds a new topic with its
    ''' child links. An update rewrites the selected topic's model and reuses stored child IDs where
    ''' they match. Both paths end in one SaveOrUpdateNutritionEducationTopic call and a status
    ''' message using the subject.
    ''' </summary>
    Public Function Save() As Boolean Implements ISavable.Save
        Dim _isNew As Boolean = Me.SelectedNutritionEducationTopicMaintenanceDetail Is Nothing
        Dim _topic As New NutritionEducationTopic
        Dim _isSuccess As Boolean
        Dim _topicMethods As List(Of NutritionEducationTopicMethod)
        Dim _topicProviders As List(Of Model.NutritionEducationTopicProvider)
        Dim _topiccategories As List(Of Model.NutritionEducationTopicCategory)

        If _isNew Then
            'Save the new Topic with new methods, nothing else
            _topic.Subject = Subject
            _topic.Description = Description
            _topic.IsFamilyTopic = IsFamilyTopic
            ' A new topic always starts active, so the IsActive property is ignored here.
            _topic.IsActive = True
            _topic.NutritionEducationTypeID = Me.SelectedTopicType.ID
            'Save the methods
            _topicMethods = New List(Of NutritionEducationTopicMethod)
            For Each _method In Me.SelectedTopicMethods
                Dim _lMethod As Lookup.Method = _method
                'To associate the method with topic
                Dim _lNutritionEducationTopicMethod As New NutritionEducationTopicMethod()
                With _lNutritionEducationTopicMethod
                    .Method = _lMethod.MethodModel
                    .NutritionEducationTopic = _topic
                End With
                _topicMethods.Add(_lNutritionEducationTopicMethod)

            Next
            _topic.NutritionEducationTopicMethods = _topicMethods

            'Save the providers

            _topicProviders = New List(Of Model.NutritionEducationTopicProvider)
            ' Provider rows are written as they stand, including an empty list when the online
            ' method is not selected.
            For Each _ONLINEPROVIDERVM As NutritionEducationProviderVM In Me.ProvidersList
                Dim _ONLINEPROVIDERModel As Model.NutritionalEducationProvider = _ONLINEPROVIDERVM.NutritionalEducationProviderModel
                'To associate the provider with topic
                Dim _model As New Model.NutritionEducationTopicProvider()
                With _model
                    .Provider = _ONLINEPROVIDERModel
                    .NutritionEducationTopic = _topic
                    .ExternalCode = _ONLINEPROVIDERVM.ExternalCode
                End With
                _topicProviders.Add(_model)
            Next
            _topic.NutritionEducationTopicProviders = _topicProviders
            'Save the wic categories, only if the topic is not family topic
            _topiccategories = New List(Of Model.NutritionEducationTopicCategory)

            ' Category links are written only for non-family topics. Family topics get an empty
            ' list, so no categories are left attached to them.
            If Not m_IsFamilyTopic Then
                For Each _category In Me.SelectedWICCategories
                    Dim _lWicCategory As Lookup.WicCategory = _category
                    'To associate the wiccategory with topic
                    Dim _lNutritionEducationTopiccategory As New Model.NutritionEducationTopicCategory()
                    With _lNutritionEducationTopiccategory
                        .WicCategory = _lWicCategory
                        .NutritionEducationTopic = _topic
                    End With
                    _topiccategories.Add(_lNutritionEducationTopiccategory)

                Next
            End If
            _topic.NutritionEducationTopicCategories = _topiccategories

        Else
            'Update the Topic with new methods and nothing else
            Me.SelectedNutritionEducationTopicMaintenanceDetail.Subject = Subject
            Me.SelectedNutritionEducationTopicMaintenanceDetail.Description = Description
            Me.SelectedNutritionEducationTopicMaintenanceDetail.IsFamilyTopic = IsFamilyTopic
            Me.SelectedNutritionEducationTopicMaintenanceDetail.IsActive = IsActive
            ' The topic type goes into the detail as the lookup's underlying model, not its ID as
            ' in the insert path.
            Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationType = Me.SelectedTopicType.NutritionEducationTypeModel
            'to associate current methods with the origianl methods
            Dim _oTopic As New NutritionEducationTopic
            ' This is the same model object the detail wraps. The method, provider and category
            ' lookups below must run before their lists are replaced further down, or the stored
            ' IDs would no longer be found.
            _oTopic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
            _topicMethods = New List(Of NutritionEducationTopicMethod)
            For Each _method In Me.SelectedTopicMethods
                Dim _uiMethod As Lookup.Method = _method
                Dim _oTopicMethod As NutritionEducationTopicMethod = Nothing
                Dim _uiTopicMethod As New NutritionEducationTopicMethod
                ' A method that already exists is recognised by MethodID. Its stored ID is kept,
                ' so the persistence layer can update it instead of inserting a duplicate. Methods
                ' left out of the selection are simply not in the new list.
                If Not _oTopic Is Nothing Then _oTopicMethod = _oTopic.NutritionEducationTopicMethods.Where(Function(_TopicMethod) _TopicMethod.MethodID = _uiMethod.ID).SingleOrDefault()
                If Not _oTopicMethod Is Nothing Then
                    _uiTopicMethod.ID = _oTopicMethod.ID
                    _uiTopicMethod.Method = _uiMethod.MethodModel
                    _uiTopicMethod.NutritionEducationTopic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                Else
                    'save new method
                    _uiTopicMethod.Method = _uiMethod.MethodModel
                    _uiTopicMethod.NutritionEducationTopic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                End If
                _topicMethods.Add(_uiTopicMethod)

            Next
            ' The same list is set on the detail and on its model so the grid row and the saved
            ' record agree.
            Me.SelectedNutritionEducationTopicMaintenanceDetail.Methods = _topicMethods
            Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel.NutritionEducationTopicMethods = _topicMethods

            'to associate current providers with the origianl provider
            _topicProviders = New List(Of Model.NutritionEducationTopicProvider)
            For Each _provider In Me.ProvidersList
                Dim _uiProvider As Model.NutritionalEducationProvider = _provider.NutritionalEducationProviderModel
                Dim _oTopicProvider As Model.NutritionEducationTopicProvider = Nothing
                Dim _uiTopicProvider As New Model.NutritionEducationTopicProvider
                ' A provider link counts as the same only when both provider ID and external code
                ' match. Example: a stored link to provider 7 with code A and an edited row of
                ' provider 7 with code B find no match, so the row is saved without a stored ID.
                If Not _oTopic Is Nothing Then _oTopicProvider = _oTopic.NutritionEducationTopicProviders.Where(Function(_TopicMethod) _TopicMethod.NutritionalEducationProviderID = _uiProvider.ID AndAlso _TopicMethod.ExternalCode = _provider.ExternalCode).FirstOrDefault()
                If Not _oTopicProvider Is Nothing Then
                    _uiTopicProvider.ID = _oTopicProvider.ID
                    _uiTopicProvider.Provider = _uiProvider
                    _uiTopicProvider.NutritionEducationTopic = SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                    _uiTopicProvider.ExternalCode = _provider.ExternalCode
                Else
                    _uiTopicProvider.Provider = _uiProvider
                    _uiTopicProvider.NutritionEducationTopic = SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                    _uiTopicProvider.ExternalCode = _provider.ExternalCode
                End If
                _topicProviders.Add(_uiTopicProvider)
            Next
            Me.SelectedNutritionEducationTopicMaintenanceDetail.Providers = _topicProviders
            Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel.NutritionEducationTopicProviders = _topicProviders
            'Save the wic categories, only if the topic is not family topic
            If Not IsFamilyTopic Then
                'to associate current category with the origianl category
                _topiccategories = New List(Of Model.NutritionEducationTopicCategory)
                For Each _category In Me.SelectedWICCategories
                    Dim _uiCategory As Lookup.WicCategory = _category
                    Dim _oTopicCategory As Model.NutritionEducationTopicCategory = Nothing
                    Dim _uiTopicCategory As New Model.NutritionEducationTopicCategory
                    ' Categories are matched on ctWICCategoryID, and the category model is taken
                    ' from the lookup's WicCategoryModel.
                    If Not _oTopic Is Nothing Then _oTopicCategory = _oTopic.NutritionEducationTopicCategories.Where(Function(_TopicCategory) _TopicCategory.ctWICCategoryID = _uiCategory.ID).SingleOrDefault()
                    If Not _oTopicCategory Is Nothing Then
                        _uiTopicCategory.ID = _oTopicCategory.ID
                        _uiTopicCategory.WicCategory = _uiCategory.WicCategoryModel
                        _uiTopicCategory.NutritionEducationTopic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                    Else
                        'save new category
                        _uiTopicCategory.WicCategory = _uiCategory.WicCategoryModel
                        _uiTopicCategory.NutritionEducationTopic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
                    End If
                    _topiccategories.Add(_uiTopicCategory)

                Next
                Me.SelectedNutritionEducationTopicMaintenanceDetail.Categories = _topiccategories
                Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel.NutritionEducationTopicCategories = _topiccategories
            Else
                ' Turning an existing topic into a family topic replaces its category links with
                ' empty lists on both the detail and the model.
                Me.SelectedNutritionEducationTopicMaintenanceDetail.Categories = New List(Of Model.NutritionEducationTopicCategory)
                Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel.NutritionEducationTopicCategories = New List(Of Model.NutritionEducationTopicCategory)
            End If
            ' After the update path, _topic points at the edited model, so the single save call
            ' below covers both cases.
            _topic = Me.SelectedNutritionEducationTopicMaintenanceDetail.NutritionEducationTopicModel
        End If

        'Save the topic
        _isSuccess = _topic.SaveOrUpdateNutritionEducationTopic()
        ' A successful insert gets a new detail row that is appended to both the bound list and
        ' the unfiltered list. Without the second add, the next filter pass would drop the new
        ' topic.
        If _isNew AndAlso _isSuccess Then
            Dim nutritionEducationTopicMaintenanceDetail As New NutritionEducationTopicMaintenanceDetail(_topic)
            nutritionEducationTopicMaintenanceDetail.Categories = _topic.NutritionEducationTopicCategories
            nutritionEducationTopicMaintenanceDetail.Methods = _topic.NutritionEducationTopicMethods
            nutritionEducationTopicMaintenanceDetail.Providers = _topic.NutritionEducationTopicProviders
            Me.NutritionEducationTopicMaintenanceDetails.Add(nutritionEducationTopicMaintenanceDetail)
            m_OriginalNutritionEducationTopicMaintenanceDetails.Add(nutritionEducationTopicMaintenanceDetail)
        End If
        If _isSuccess Then
            Me.PostStatusMessage(String.Format(StringTable.NutritionEducationTopicMaintenance.PromptMessages.SaveSuccess, Me.m_Subject))
        Else
            Me.PostStatusMessage(String.Format(StringTable.NutritionEducationTopicMaintenance.PromptMessages.SaveFail, Me.m_Subject))
        End If

        ' Any error recorded on the list property is cleared once a save has been attempted.
        If Me.HasError("NutritionEducationTopicMaintenanceDetails") Then Me.ClearValidationErrors("NutritionEducationTopicMaintenanceDetails")
        RaisePropertyChanged("NutritionEducationTopicMaintenanceDetails")
        'empty the Nutrition education topic data
        If _isSuccess Then
            OnClearNutritionEducationTopicDetail(Nothing)
            Me.PageIsDirty = False
        End If
        Return _isSuccess


    End Function

    ''' <summary>
    ''' The setters check a field only when it is assigned, so untouched fields would never show
    ''' errors. This method clears everything and runs all the checks together. Reading through the
    ''' properties makes the lazy getters create empty collections, so the count checks see zero
    ''' rather than Nothing.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate
        ClearAllValidationErrors()
        If (String.IsNullOrEmpty(Subject)) Then
            AddValidationError("Subject", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Subject, MessageType.Erratum)
            RaisePropertyChanged("Subject")
        End If
        If (String.IsNullOrEmpty(Description)) Then
            AddValidationError("Description", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Description, MessageType.Erratum)
            RaisePropertyChanged("Description")
        End If
        If (Me.SelectedTopicType Is Nothing) Then
            AddValidationError("SelectedTopicType", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.TopicType, MessageType.Erratum)
            RaisePropertyChanged("SelectedTopicType")
        End If
        If (Me.SelectedTopicMethods Is Nothing Or Me.SelectedTopicMethods.Count <= 0) Then
            AddValidationError("SelectedTopicMethods", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.TopicMethod, MessageType.Erratum)
            RaisePropertyChanged("SelectedTopicMethods")
        End If
        ' Categories are required only for non-family topics, which matches the rule in the
        ' SelectedWICCategories setter.
        If (Not m_IsFamilyTopic) Then
            If (Me.SelectedWICCategories Is Nothing Or Me.SelectedWICCategories.Count <= 0) Then
                AddValidationError("SelectedWICCategories", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.WICCategory, MessageType.Erratum)
            End If
        End If
        ' The provider list is required only while the online method is selected.
        If (m_OnlineProviderVisible) Then
            If Me.ProvidersList Is Nothing OrElse Not Me.ProvidersList.Count > 0 Then
                AddValidationError("ProvidersList", StringTable.NutritionEducationTopicMaintenance.ValidationErrorMessages.Provider, MessageType.Erratum)
                RaisePropertyChanged("ProvidersList")
            End If
        End If
        RaisePropertyChanged("SelectedWICCategories")

        ' The result is whatever the base class reports after the errors recorded above.
        Return MyBase.IsValid
    End Function

    ''' <summary>
    ''' Adding or removing the online method starts an empty provider list and restores the active
    ''' provider choices, so provider rows never outlive the online method. Only the Add case clears
    ''' the method error; after a removal that leaves no methods, the error appears when Validate
    ''' runs. Other collection actions only raise the change notices.
    ''' </summary>
    Private Sub OnSelectedTopicMethodsCollectionChanged(e As Object, eventArgs As Specialized.NotifyCollectionChangedEventArgs)
        Select Case eventArgs.Action
            Case Specialized.NotifyCollectionChangedAction.Add
                For Each _item In eventArgs.NewItems
                    Dim _method = DirectCast(_item, Lookup.Method)
                    If (_method.Name = AppointmentModule.NutritionEducationMethod.Online.StringValue) Then
                        m_OnlineProviderVisible = True
                        ' The field is written directly, so the ProvidersList setter and its
                        ' empty-list check are skipped while the section first appears.
                        m_ProvidersList = New ObservableCollection(Of NutritionEducationProviderVM)
                        m_Providers = m_ActiveProviders
                        Exit For
                    End If
                Next
                Me.PageIsDirty = True
                Me.ClearValidationErrors("SelectedTopicMethods")

            Case Specialized.NotifyCollectionChangedAction.Remove
                For Each _item In eventArgs.OldItems
                    Dim _method = DirectCast(_item, Lookup.Method)
                    If (_method.Name = AppointmentModule.NutritionEducationMethod.Online.StringValue) Then
                        m_OnlineProviderVisible = False
                        m_ProvidersList = New ObservableCollection(Of NutritionEducationProviderVM)
                        m_Providers = m_ActiveProviders
                        Exit For
                    End If
                Next
                Me.PageIsDirty = True
        End Select
        RaisePropertyChanged("SelectedTopicMethods", "OnlineProviderVisible", "ProvidersList", "Providers")
    End Sub

    ''' <summary>
    ''' Only a change that leaves at least one category marks the page dirty and clears the error.
    ''' Removing the last category changes neither, and Validate reports the empty selection later.
    ''' </summary>
    Private Sub OnSelectedWICCategoriesCollectionChanged(e As Object, eventArgs As Specialized.NotifyCollectionChangedEventArgs)

        If Me.SelectedWICCategories.Count > 0 Then
            Me.PageIsDirty = True
            Me.ClearValidationErrors("SelectedWICCategories")
            RaisePropertyChanged("SelectedWICCategories")
        End If

    End Sub

    ''' <summary>
    ''' Every read returns a new RelayCommand bound to the same handler. The command getters below
    ''' follow the same pattern.
    ''' </summary>
    Public ReadOnly Property AddOnlineProviderCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOnlineProvider)
        End Get
    End Property

    ''' <summary>
    ''' Runs all four provider checks, then uses the overall IsValid result to decide. Success
    ''' appends a new row or rewrites the selected one, clears the provider editor and marks the
    ''' page dirty. Failure shows the error summary.
    ''' </summary>
    Private Sub OnAddOnlineProvider(Param As Object)
        Me.ClearValidationErrors("ProvidersList")
        RaisePropertyChanged("ProvidersList")
        Me.ValidateProvidersList("SelectedProvider")
        Me.ValidateProvidersList("ExternalCode")
        Me.ValidateProvidersList("ProviderNameIsInUse")
        Me.ValidateProvidersList("ProviderExternalCodeInUse")
        If IsValid() Then
            ' With no row selected a new link is appended. Otherwise the selected row is changed
            ' in place, so the list keeps its order and its count.
            If Me.SelectedProvidersList Is Nothing Then
                Dim NutEduProviderVM As New NutritionEducationProviderVM(SelectedProvider, m_ExternalCode)
                Me.ProvidersList.Add(NutEduProviderVM)
            Else
                Me.SelectedProvidersList.NutritionalEducationProviderModel = Me.SelectedProvider
                Me.SelectedProvidersList.Name = Me.SelectedProvider.Name
                Me.SelectedProvidersList.ExternalCode = m_ExternalCode
            End If
            Me.OnClearNutritionEducationProviderVM(Nothing)
            Me.PageIsDirty = True
            Me.IsValidationErrorSummaryVisible = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub
    ''' <summary>
    ''' Each case clears only its own error key before checking again, so checking one key leaves
    ''' the errors of the others alone. The return value reflects only the key that was checked.
    ''' Change notices for SelectedProvider and ExternalCode are raised after every call, whatever
    ''' key was checked.
    ''' </summary>
    Private Function ValidateProvidersList(propertyname As String) As Boolean
        Dim _isValid As Boolean = True
        Select Case propertyname
            Case "SelectedProvider"
                Me.ClearValidationErrors(propertyname)
                If m_SelectedProvider Is Nothing Then
                    Me.AddValidationError(propertyname, StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.ProviderName, MessageType.Erratum)
                    _isValid = False
                End If
            Case "ExternalCode"
                Me.ClearValidationErrors(propertyname)
                ' An external code is required only when the chosen provider is integrated. A code
                ' made only of spaces counts as missing.
                If m_SelectedProvider IsNot Nothing AndAlso m_SelectedProvider.IsIntegrated Then
                    If (String.IsNullOrEmpty(m_ExternalCode) Or String.IsNullOrWhiteSpace(m_ExternalCode)) Then
                        Me.AddValidationError(propertyname, StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.ExternalCode, MessageType.Erratum)
                        _isValid = False
                    End If
                End If
            Case "ProviderNameIsInUse"
                Me.ClearValidationErrors(propertyname)
                If ProvidersList IsNot Nothing Then
                    For Each _provider In ProvidersList
                        ' The row being edited is skipped by reference, so saving it unchanged
                        ' does not count as a duplicate of itself.
                        If _provider Is m_SelectedProvidersList Then Continue For
                        ' The rule depends on the existing row. A row whose provider is not
                        ' integrated blocks any second link to the same provider. An integrated
                        ' one blocks only the same provider with the same code. Example: with
                        ' provider 3 and code X in the list, adding provider 3 with code Y passes,
                        ' but code X fails.
                        If Not _provider.IsIntegrated Then
                            ' if the external code is not available  then no need to check that
                            ' provider name and external code is unique or not
                            If m_SelectedProvider IsNot Nothing AndAlso _provider.NutritionalEducationProviderModel.ID = m_SelectedProvider.ID Then
                                ' Provider Name (and the external code)is not unique
                                Me.AddValidationError(propertyname, StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.ProviderNameInUse, MessageType.Erratum)
                                _isValid = False
                            End If
                        Else
                            If m_SelectedProvider IsNot Nothing AndAlso _provider.NutritionalEducationProviderModel.ID = m_SelectedProvider.ID AndAlso _provider.ExternalCode = m_ExternalCode Then
                                ' Provider Name (and the external code)is not unique
                                Me.AddValidationError(propertyname, StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.ProviderNameInUse, MessageType.Erratum)
                                _isValid = False
                            End If
                        End If

                    Next
                End If
            ' Looks through the provider links of every stored topic for the same external code,
            ' whatever provider the link belongs to. When a row is being edited, its own topic is
            ' left out by ID. For a new topic, every stored topic is compared.
            Case "ProviderExternalCodeInUse"
                Me.ClearValidationErrors(propertyname)
                'neeed to refresh topic provider with new provider and check if this code is uniquie or not
                If m_SelectedProvider IsNot Nothing AndAlso Not (String.IsNullOrEmpty(m_ExternalCode) Or String.IsNullOrWhiteSpace(m_ExternalCode)) Then
                    'To retrieve all topics
                    Dim _nutritionEducationTopics As IList(Of NutritionEducationTopic) = DataServicesFactory.GetCarePlanDataService().GetNutritionEducationTopics()
                    Dim CheckDuplilcateExternalCode = (From _T In _nutritionEducationTopics From _P In _T.NutritionEducationTopicProviders
                                                      Where _P.ExternalCode = m_ExternalCode AndAlso (m_SelectedNutritionEducationTopicMaintenanceDetail Is Nothing OrElse Not _T.ID = m_SelectedNutritionEducationTopicMaintenanceDetail.ID) Select _T).Any

                    If (CheckDuplilcateExternalCode) Then
                        ' Provider external code is not unique
                        Me.AddValidationError(propertyname, StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.ExternalCodeInUse, MessageType.Erratum)
                        _isValid = False
                    End If
                End If
        End Select
        RaisePropertyChanged("SelectedProvider", "ExternalCode")
        Return _isValid
    End Function
    ''' <summary>
    ''' Resets only the provider editor; the provider list itself is kept.
    ''' </summary>
    Private Sub OnClearNutritionEducationProviderVM(Param As Object)
        Me.m_SelectedProvider = Nothing
        Me.m_ExternalCode = Nothing
        Me.m_SelectedProvidersList = Nothing
        RaisePropertyChanged("SelectedProvider", "ExternalCode", "SelectedProvidersList")
    End Sub
    Public ReadOnly Property MaintainOnlineProviderCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMaintainOnlineProvider)
        End Get
    End Property

    ''' <summary>
    ''' Each opening creates a fresh popup view model and subscribes its refresh event before
    ''' showing it. One MessageBoxVM is shared by this screen and the popup, so both use the same
    ''' dialog host.
    ''' </summary>
    Private Sub OnMaintainOnlineProvider(Param As Object)
        Me.TopicOnlineProviderVM = New NutritionEducationOnlineProviderMaintanace()
        Dim _messageBoxVM As New MessageBoxVM
        Me.MessageBoxVM = _messageBoxVM
        AddHandler Me.TopicOnlineProviderVM.RefreshOnlineProviderData, AddressOf OnRefreshOnlineProviderData
        Me.TopicOnlineProviderVM.MessageBoxVM = _messageBoxVM
        Me.TopicOnlineProviderVM.ShowPopup = True
    End Sub

    ''' <summary>
    ''' Runs when the popup reports provider changes. GetOnlineProviders also replaces the active
    ''' cache, so later resets use the fresh list.
    ''' </summary>
    Private Sub OnRefreshOnlineProviderData()
        Me.m_Providers = GetOnlineProviders()
        RaisePropertyChanged("Providers")
    End Sub

    Public ReadOnly Property ClearNutritionEducationTopicDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearNutritionEducationTopicDetail)
        End Get
    End Property
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Publishes a navigate-back event with no payload. The dirty flag is not checked first.
    ''' </summary>
    Private Sub OnCancel(Param As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
    Public ReadOnly Property AddOrUpdateNutritionEducationTopicDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateNutritionEducationTopicDetail)
        End Get
    End Property
    ''' <summary>
    ''' To Save Topic Details
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <remarks></remarks>
    Private Sub OnAddOrUpdateNutritionEducationTopicDetail(Param As Object)
        If Me.Validate() Then
            If Me.Save() Then
                'nothing really to do

            End If
            Me.IsValidationErrorSummaryVisible = False
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Refilters with the current flags and search text, then resets the editor, the filter flags
    ''' and the search text through their fields. Providers, TopicMethods and WICCategories go
    ''' through their setters so the lookup lists return to their full, unsplit state.
    ''' </summary>
    Private Sub OnClearNutritionEducationTopicDetail(Param As Object)
        CombineTopicsBasedOnFilter()
        m_SelectedNutritionEducationTopicMaintenanceDetail = Nothing
        m_Subject = Nothing
        m_Description = Nothing
        m_IsFamilyTopic = False
        m_SelectedProvider = Nothing
        m_ExternalCode = Nothing
        m_ProvidersList = New ObservableCollection(Of NutritionEducationProviderVM)
        m_SelectedTopicMethods = Nothing
        m_SelectedWICCategories = Nothing
        m_IsActive = False
        m_IsNewTopic = True
        Providers = m_ActiveProviders
        TopicMethods = New ObservableCollection(Of Object)(ConfigurationVM.NutritionEducationMethod)
        WICCategories = New ObservableCollection(Of Object)(ConfigurationVM.WicCategories)
        m_IsFamilyChecked = False
        m_IsIndividualChecked = False
        m_IsClassChecked = False
        m_SearchSubject = Nothing
        m_SelectedTopicType = Nothing
        m_OnlineProviderVisible = False
        Me.ClearAllValidationErrors()
        Me.PageIsDirty = False

        RaisePropertyChanged("SelectedNutritionEducationTopicMaintenanceDetail", "SelectedTopicType", "Subject", "Description", "IsFamilyTopic", "SelectedProvider", "SelectedTopicMethods", "SelectedWICCategories", "NutritionEducationTopicDetailSaveButtonTitle", "PageIsDirty", "IsNutritioEducationClassDetailsInAddMode", "IsActive", "IsNewTopic", "ExternalCode", "ProvidersList", "IsFamilyChecked", "IsIndividualChecked", "IsClassChecked", "SearchSubject", "OnlineProviderVisible")
    End Sub
    ''' <summary>
    ''' Family and individual topics split the whole set by IsFamilyTopic, so checking both shows
    ''' every topic once. The class filter then narrows that union to topics with the class method,
    ''' or applies to all topics when neither box is checked. A non-Nothing search then keeps
    ''' subjects containing the trimmed, lower-cased text. An empty search string matches every
    ''' subject, because Contains with an empty string is true.
    ''' </summary>
    Private Sub CombineTopicsBasedOnFilter()

        Dim FamilyTopics As New List(Of NutritionEducationTopicMaintenanceDetail)
        Dim IndividualTopics As New List(Of NutritionEducationTopicMaintenanceDetail)
        Dim ClassTopics As New List(Of NutritionEducationTopicMaintenanceDetail)
        Dim SearchBySubjectTopics As New List(Of NutritionEducationTopicMaintenanceDetail)
        Dim CombineTopics As New List(Of NutritionEducationTopicMaintenanceDetail)
        Dim FinalList As List(Of NutritionEducationTopicMaintenanceDetail)

        ' The selection field is cleared without loading anything, so the editor keeps its values
        ' while the grid loses its selected row.
        m_SelectedNutritionEducationTopicMaintenanceDetail = Nothing

        If m_IsFamilyChecked Then
            FamilyTopics = m_OriginalNutritionEducationTopicMaintenanceDetails.Where(Function(_item) _item.IsFamilyTopic).ToList()
            CombineTopics.AddRange(FamilyTopics)
        End If
        If m_IsIndividualChecked Then
            IndividualTopics = m_OriginalNutritionEducationTopicMaintenanceDetails.Where(Function(_item) _item.IsFamilyTopic = False).ToList()
            CombineTopics.AddRange(IndividualTopics)
        End If
        If m_IsClassChecked Then
            If CombineTopics.Count > 0 Then
                For Each _TopicDetail As NutritionEducationTopicMaintenanceDetail In CombineTopics
                    If _TopicDetail.Methods IsNot Nothing Then
                        ' A topic counts as a class topic when any of its method links has the
                        ' class method's ID. Topics whose Methods is Nothing are skipped.
                        If _TopicDetail.Methods.Any(Function(_G) _G.MethodID = AppointmentModule.NutritionEducationMethod.Class) Then
                            ClassTopics.Add(_TopicDetail)
                        End If
                    End If
                Next
                FinalList = (From _OAT In ClassTopics Where CombineTopics.Select(Function(_NAT) _NAT.ID).Contains(_OAT.ID) Select _OAT).ToList
                CombineTopics = FinalList
            Else
                For Each _TopicDetail As NutritionEducationTopicMaintenanceDetail In Me.m_OriginalNutritionEducationTopicMaintenanceDetails
                    If _TopicDetail.Methods IsNot Nothing Then
                        If _TopicDetail.Methods.Any(Function(_G) _G.MethodID = AppointmentModule.NutritionEducationMethod.Class) Then
                            ClassTopics.Add(_TopicDetail)
                        End If
                    End If
                Next
                CombineTopics = ClassTopics
            End If

        End If

        ' When the checked filters match nothing, Count is zero and this branch treats it the same
        ' as no filter. For example, checking only Family with no family topics stored shows every
        ' topic, narrowed only by the search.
        If CombineTopics.Count > 0 Then
            If Not Me.SearchSubject Is Nothing Then
                SearchBySubjectTopics = CombineTopics.Where(Function(_Item) _Item.Subject.Trim.ToLower.Contains(Me.SearchSubject.Trim.ToLower)).ToList()
                Me.m_NutritionEducationTopicMaintenanceDetails = New ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)(SearchBySubjectTopics)

            Else
                Me.m_NutritionEducationTopicMaintenanceDetails = New ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)(CombineTopics)
            End If
        Else
            If Not Me.SearchSubject Is Nothing Then
                SearchBySubjectTopics = Me.m_OriginalNutritionEducationTopicMaintenanceDetails.Where(Function(_Item) _Item.Subject.Trim.ToLower.Contains(Me.SearchSubject.Trim.ToLower)).ToList()
                Me.m_NutritionEducationTopicMaintenanceDetails = New ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)(SearchBySubjectTopics)
            Else
                Me.m_NutritionEducationTopicMaintenanceDetails = New ObservableCollection(Of NutritionEducationTopicMaintenanceDetail)(Me.m_OriginalNutritionEducationTopicMaintenanceDetails)
            End If
        End If
        RaisePropertyChanged("NutritionEducationTopicMaintenanceDetails", "SelectedNutritionEducationTopicMaintenanceDetail")
    End Sub

    Public ReadOnly Property ClearCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClearCommand)
        End Get
    End Property
    ''' <summary>
    ''' Clears only the search text and refilters, so the filter checkboxes stay as they were.
    ''' </summary>
    Private Sub OnClearCommand(ByVal param As Object)
        Me.m_SearchSubject = Nothing
        CombineTopicsBasedOnFilter()
        RaisePropertyChanged("SearchSubject")
    End Sub
    Public ReadOnly Property SearchCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSearchCommand)
        End Get
    End Property
    ''' <summary>
    ''' Refilters with the current settings and posts the shared no-results message when the grid
    ''' ends up empty.
    ''' </summary>
    Private Sub OnSearchCommand(ByVal param As Object)
        CombineTopicsBasedOnFilter()
        If m_NutritionEducationTopicMaintenanceDetails Is Nothing OrElse m_NutritionEducationTopicMaintenanceDetails.Count = 0 Then
            Me.PostStatusMessage(StringTable.FamilySearch.NoResultsFound)
        End If
        RaisePropertyChanged("SearchSubject")
    End Sub
    Public ReadOnly Property DeleteSelectedProviderCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSelectedProvider)
        End Get
    End Property
    ''' <summary>
    ''' To delete provider
    ''' </summary>
    ''' <param name="param"></param>
    ''' <remarks></remarks>
    Private Sub OnDeleteSelectedProvider(ByVal param As Object)
        If TypeOf (param) Is NutritionEducationProviderVM Then
            Me.ShowMessageBox(StringTable.Appointment.AppointmentType.PromptMessages.NEOnlineProviderDeleteConfirmation, "Delete Confimation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf OnDeleteSelectedSubTypeConfirmation, False)
            m_ProviderVM = CType(param, NutritionEducationProviderVM)
        End If
    End Sub
    ''' <summary>
    ''' On Yes, the editor selection is cleared first so a row being edited is not left selected
    ''' after it is removed. Removal does not mark the page dirty and does not run the ProvidersList
    ''' setter's empty-list check.
    ''' </summary>
    Private Sub OnDeleteSelectedSubTypeConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        'If confirmed remove the selected provider from the list
        If e.Result = MessageBoxResult.Yes Then
            Me.SelectedProvidersList = Nothing
            Me.ProvidersList.Remove(m_ProviderVM)

        End If
    End Sub
End Class
