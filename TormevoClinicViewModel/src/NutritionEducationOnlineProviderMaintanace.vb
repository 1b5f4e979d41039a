' Edits one online nutrition education provider at a time, either adding a new one or updating one
' picked from a list that the constructor loads from the model. Picking an item copies its values
' into this screen's own fields. When nothing is picked the screen is in add mode, which is also
' what Save uses to choose between building a new model and writing back to the picked item. The
' add/update command runs Validate and then Save. Save posts a status message, resets the form and
' returns a flag; the command raises RefreshOnlineProviderData only when that flag is true. Cancel
' asks whether to save when the page is dirty.
Imports System.Collections.ObjectModel
Imports System.Text.RegularExpressions
Imports System.Windows
Imports Model = Tormevo.Model
Public Class NutritionEducationOnlineProviderMaintanace
    Inherits ViewModelBase
    Implements ISavable

#Region " Public Events "

    ''' <summary>
    ''' Raised only by the add/update command after Save returns True; calling Save directly through
    ''' ISavable does not raise it.
    ''' </summary>
    Public Event RefreshOnlineProviderData()

#End Region

#Region " Private Member Declarations "

    'Strings
    Private m_Name As String
    ''' <summary>
    ''' These backing fields are also written directly by the clear and selection handlers, which
    ''' bypass the setters' validation and leave PageIsDirty unchanged.
    ''' </summary>
    Private m_Description As String
    Private m_WebsiteURL As String

    'Booleans
    Private m_IsIntegrated As Boolean
    Private m_IsActive As Boolean

#End Region

#Region " Public Properties "
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value

            ' Old errors for the key are dropped first so a fixed value does not keep a stale
            ' message; only null or empty counts as missing, so a name of spaces passes.
            ClearValidationErrors("Name")

            If String.IsNullOrEmpty(Name) Then
                AddValidationError("Name", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.Name, MessageType.Erratum)
            End If

            ' Any assignment marks the page dirty, even the same value, so OnCancel will then
            ' prompt.
            PageIsDirty = True
            RaisePropertyChanged("Name")

        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
            PageIsDirty = True

            RaisePropertyChanged("Description")
        End Set
    End Property

    Public Property WebsiteURL() As String
        Get
            Return m_WebsiteURL
        End Get
        Set(ByVal value As String)
            m_WebsiteURL = value

            ClearValidationErrors("WebsiteURL")

            If String.IsNullOrEmpty(WebsiteURL) Then
                AddValidationError("WebsiteURL", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.WebsiteURL, MessageType.Erratum)
            ElseIf Not IsUrlValid(WebsiteURL) Then
                AddValidationError("WebsiteURL", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.CorrectWebsiteURLformat, MessageType.Erratum)
            End If

            PageIsDirty = True
            RaisePropertyChanged("WebsiteURL")
        End Set
    End Property

    Public Property IsIntegrated() As Boolean
        Get
            Return m_IsIntegrated
        End Get
        Set(ByVal value As Boolean)
            m_IsIntegrated = value
            PageIsDirty = True
            RaisePropertyChanged("IsIntegrated")
        End Set
    End Property

    Public Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            m_IsActive = value
            PageIsDirty = True
            RaisePropertyChanged("IsActive")
        End Set
    End Property

    ''' <summary>
    ''' True after construction, after a clear and when the selection is set to Nothing; false once
    ''' an item is selected. Save does not read this flag and decides add versus update from the
    ''' selection instead.
    ''' </summary>
    Private m_IsNewProvider As Boolean
    Public ReadOnly Property IsNewProvider As Boolean
        Get
            Return m_IsNewProvider
        End Get
    End Property

    Private m_SelectedNutritionEducationTopicProviderMaintanaceItem As NutritionEducationTopicOnlineProviderItem
    Public Property SelectedNutritionEducationTopicProviderMaintanaceItem() As NutritionEducationTopicOnlineProviderItem
        Get
            Return m_SelectedNutritionEducationTopicProviderMaintanaceItem
        End Get
        Set(ByVal value As NutritionEducationTopicOnlineProviderItem)
            m_SelectedNutritionEducationTopicProviderMaintanaceItem = value
            ' A non-null item is copied into the editable fields. Nothing only sets the
            ' new-provider flag and leaves the fields holding whatever they had.
            If value IsNot Nothing Then
                OnSelectedNutritionEducationOnlineProviderItemChanged(value)
            Else
                m_IsNewProvider = True
            End If
            RaisePropertyChanged("SelectedNutritionEducationTopicProviderMaintanaceItem",
                                 "NutritionEducationOnlineProviderSaveButtonTitle",
                                 "IsNutritioEducationOnlineProviderInAddMode",
                                 "IsNewProvider")
        End Set
    End Property

    ''' <summary>
    ''' This is derived from the selection, so every place that changes the selection raises this
    ''' name too.
    ''' </summary>
    Public ReadOnly Property NutritionEducationOnlineProviderSaveButtonTitle As String
        Get
            If m_SelectedNutritionEducationTopicProviderMaintanaceItem IsNot Nothing Then
                Return "Update"
            End If
            Return "Add"
        End Get
    End Property

    Public ReadOnly Property IsNutritioEducationOnlineProviderInAddMode() As Boolean
        Get
            Return (m_SelectedNutritionEducationTopicProviderMaintanaceItem Is Nothing)
        End Get
    End Property

    Private m_NutritionEducationTopicOnlineProviderItems As ObservableCollection(Of NutritionEducationTopicOnlineProviderItem)
    Public Property NutritionEducationTopicOnlineProviderItems() As ObservableCollection(Of NutritionEducationTopicOnlineProviderItem)
        Get
            Return m_NutritionEducationTopicOnlineProviderItems
        End Get
        Set(ByVal value As ObservableCollection(Of NutritionEducationTopicOnlineProviderItem))
            m_NutritionEducationTopicOnlineProviderItems = value
            RaisePropertyChanged("NutritionEducationTopicOnlineProviderItems")
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region
#Region " Constructors "
    Public Sub New()
        ' Each model is wrapped in an item that holds the same model instance, so edits made
        ' through an item change the loaded model.
        Dim cProviders As List(Of Model.NutritionalEducationProvider) = Model.NutritionalEducationProvider.GetNutritionEducationProviders()
        m_IsNewProvider = True
        Dim convProviders As New List(Of NutritionEducationTopicOnlineProviderItem)
        For Each provider As Model.NutritionalEducationProvider In cProviders

            Dim cProvider As New NutritionEducationTopicOnlineProviderItem(provider)
            convProviders.Add(cProvider)

        Next
        m_NutritionEducationTopicOnlineProviderItems = New ObservableCollection(Of NutritionEducationTopicOnlineProviderItem)(convProviders)
        PageIsDirty = False
        RaisePropertyChanged("NutritionEducationTopicOnlineProviderItems")
    End Sub
#End Region
#Region " Commands "

    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel, Nothing)
        End Get
    End Property

    Private Sub OnCancel(ByVal Param As Object)
        ' A dirty page gets a Yes/No/Cancel prompt, while a clean page closes the popup at once.
        If PageIsDirty Then

            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnCancelConfirmation), False)

        Else
            ShowPopup = False
        End If

    End Sub
    ''' <summary>
    ''' Yes saves through the same command and closes only if IsValid holds afterwards. No closes
    ''' without saving and leaves the edited values in the fields. Cancel keeps the popup open.
    ''' </summary>
    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)
        If Param.Result = MessageBoxResult.Yes Then
            AddOrUpdateNutritionEducationOnlineProviderCommand.Execute(Nothing)
            If IsValid Then ShowPopup = False
        ElseIf Param.Result = MessageBoxResult.No Then
            ShowPopup = False
        End If
    End Sub

    Public ReadOnly Property AddOrUpdateNutritionEducationOnlineProviderCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddOrUpdateNutritionEducationOnlineProvider, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The summary is hidden after any validation that passes, even when Save then reports failure.
    ''' </summary>
    Private Sub OnAddOrUpdateNutritionEducationOnlineProvider(ByVal Param As Object)
        If Validate() Then
            If Save() Then RaiseEvent RefreshOnlineProviderData()
            IsValidationErrorSummaryVisible = False
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Public ReadOnly Property ClearNutritionEducationOnlineProviderCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClearNutritionEducationOnlineProvider, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Everything is reset through the backing fields, so no validation runs and the dirty flag set
    ''' by the setters is avoided, and all dependent names are raised in one call.
    ''' </summary>
    Private Sub OnClearNutritionEducationOnlineProvider(ByVal Param As Object)
        'Last selected item
        m_SelectedNutritionEducationTopicProviderMaintanaceItem = Nothing
        m_Name = Nothing
        m_WebsiteURL = Nothing
        m_Description = Nothing
        ' Assigning Nothing to a Boolean in VB gives False, so both flags end up False.
        m_IsActive = Nothing
        m_IsIntegrated = Nothing
        m_IsNewProvider = True
        ClearAllValidationErrors()
        PageIsDirty = False

        'Raise Changed
        RaisePropertyChanged("SelectedNutritionEducationTopicProviderMaintanaceItem",
                             "Name",
                             "WebsiteURL",
                             "Description",
                             "IsActive",
                             "IsIntegrated",
                             "NutritionEducationOnlineProviderSaveButtonTitle",
                             "PageIsDirty",
                             "IsNutritioEducationOnlineProviderInAddMode",
                             "IsNewProvider")
    End Sub
#End Region
#Region " Private Methods "

    ''' <summary>
    ''' Errors are cleared before loading so that messages from earlier edits do not carry over.
    ''' PageIsDirty is not touched, so a page that was already dirty stays dirty.
    ''' </summary>
    Private Sub OnSelectedNutritionEducationOnlineProviderItemChanged(ByVal ProviderItem As NutritionEducationTopicOnlineProviderItem)
        ClearAllValidationErrors()
        If ProviderItem IsNot Nothing Then
            m_IsNewProvider = False
            m_Name = ProviderItem.Name
            m_WebsiteURL = ProviderItem.WebsiteURL
            m_Description = ProviderItem.Description
            m_IsActive = ProviderItem.IsActive
            m_IsIntegrated = ProviderItem.IsIntegrated
        End If

        RaisePropertyChanged("Name",
                             "WebsiteURL",
                             "Description",
                             "IsActive",
                             "IsIntegrated",
                             "NutritionEducationOnlineProviderSaveButtonTitle",
                             "IsNutritioEducationOnlineProviderInAddMode",
                             "IsNewProvider")
    End Sub
    Public Function Save() As Boolean Implements ISavable.Save
        ' The selection alone decides the mode: Nothing means a new provider is added.
        Dim IsInAddMode As Boolean = (SelectedNutritionEducationTopicProviderMaintanaceItem Is Nothing)

        Dim provider As New Model.NutritionalEducationProvider
        If IsInAddMode Then
            'Build a NE Provider MODEL object based off of the current state of this ViewModel

            provider.Name = Name
            provider.Description = Description
            provider.WebsiteURL = WebsiteURL
            ' New providers are always saved as active, whatever the IsActive field holds.
            provider.IsActive = True
            provider.IsIntegrated = IsIntegrated

            ' The item is appended before the model save, and on failure it is removed at index
            ' Count - 1, which relies on it still being the last entry.
            Dim CTopicOnlineProvider As New NutritionEducationTopicOnlineProviderItem(provider)
            NutritionEducationTopicOnlineProviderItems.Add(CTopicOnlineProvider)

        Else
            ' These setters write straight into the wrapped model, so the model taken below
            ' already holds the edits. The edits stay in the item even if the save fails.
            SelectedNutritionEducationTopicProviderMaintanaceItem.Name = Name
            SelectedNutritionEducationTopicProviderMaintanaceItem.Description = Description
            SelectedNutritionEducationTopicProviderMaintanaceItem.WebsiteURL = WebsiteURL
            SelectedNutritionEducationTopicProviderMaintanaceItem.IsActive = IsActive
            SelectedNutritionEducationTopicProviderMaintanaceItem.IsIntegrated = IsIntegrated
            provider = SelectedNutritionEducationTopicProviderMaintanaceItem.NutritionalEducationProviderModel
        End If

        Dim SavedOrUpdated As Boolean = provider.SaveOrUpdateNutritionEducationProvider()

        If SavedOrUpdated Then
            ' The message uses m_Name here because the clear at the end of this method sets it to
            ' Nothing.
            PostStatusMessage(String.Format(StringTable.NutritionEducationOnlineProviderMaintenance.PromptMessages.SaveSuccess, m_Name))
        Else
            If IsInAddMode Then NutritionEducationTopicOnlineProviderItems.RemoveAt(NutritionEducationTopicOnlineProviderItems.Count - 1)
            PostStatusMessage(String.Format(StringTable.NutritionEducationOnlineProviderMaintenance.PromptMessages.SaveFail,
                                            m_Name))
        End If

        If Me.HasError("NutritionEducationTopicOnlineProviderItems") Then
            Me.ClearValidationErrors("NutritionEducationTopicOnlineProviderItems")
        End If

        RaisePropertyChanged("NutritionEducationTopicOnlineProviderItems")
        ' The form is reset to add mode whatever the outcome, so after a failed update the
        ' selection is gone too.
        OnClearNutritionEducationOnlineProvider(Nothing)
        PageIsDirty = False
        Return SavedOrUpdated
    End Function

    ''' <summary>
    ''' Only Name and WebsiteURL are rechecked, using the same rules as their setters, so fields
    ''' that were never edited also get errors. The result is the base class's IsValid, which
    ''' reflects every recorded error.
    ''' </summary>
    Public Function Validate() As Boolean Implements ISavable.Validate

        If String.IsNullOrEmpty(Name) Then
            ClearValidationErrors("Name")
            AddValidationError("Name", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.Name, MessageType.Erratum)
            RaisePropertyChanged("Name")
        End If

        If String.IsNullOrEmpty(WebsiteURL) Then
            ClearValidationErrors("WebsiteURL")
            AddValidationError("WebsiteURL", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.WebsiteURL, MessageType.Erratum)
            RaisePropertyChanged("WebsiteURL")
        ElseIf Not IsUrlValid(WebsiteURL) Then
            ClearValidationErrors("WebsiteURL")
            AddValidationError("WebsiteURL", StringTable.NutritionEducationOnlineProviderMaintenance.ValidationErrorMessages.CorrectWebsiteURLformat, MessageType.Erratum)
            RaisePropertyChanged("WebsiteURL")
        End If


        Return IsValid
    End Function
    Private Function IsUrlValid(ByVal Url As String) As Boolean
        Return Regex.IsMatch(Url, "^(http|https)://([\w-]+\.)+[\w-]+(:\d+)?([/?#].*)?$")
    End Function

#End Region

End Class
