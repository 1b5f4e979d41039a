' Edits one risk code at a time from a list loaded from the certification data service. Each row's
' type is taken from the first risk factor that refers to its code. Selecting a row through
' CurrentRiskCode copies its values into this view model's own fields, and the edit properties
' bind to those fields, so edits never change the RiskCodeDetails item. Save sends the ID,
' IsHighRisk, IsActive and RiskType ID to the model, then reloads the whole list. Cancel asks
' before leaving when PageIsDirty is set. RiskFactors is fetched lazily and cached; the
' constructor, CurrentRiskCode and LoadRiskCodes all share this cache, and LoadRiskCodes clears
' it.
Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events

Public Class RiskCodeMaintenance
    Inherits ViewModelBase

#Region "Class Level Fields"
    Private m_ID As Integer
    ''' <summary>
    ''' The constructor adds to this field directly. LoadRiskCodes instead swaps in a new collection
    ''' through the RiskCodes property, so bindings are notified.
    ''' </summary>
    Private m_RiskCodes As New ObservableCollection(Of RiskCodeDetails)
    Private m_CurrentRiskCode As RiskCodeDetails
    Private m_Code As String
    Private m_DisplayCode As String

    Private m_RiskType As Lookup.RiskFactorAssignmentType

    ''' <summary>
    ''' CurrentRiskCode looks up the selected code's type in this list by ID. The list must
    ''' therefore be filled before a code is selected, which is why the constructor sets RiskTypes
    ''' before CurrentRiskCode.
    ''' </summary>
    Private m_RiskTypes As New List(Of Lookup.RiskFactorAssignmentType)

    Private m_Description As String
    Private m_IsHighRisk As Boolean
    Private m_IsActive As Boolean
    Private m_IsImplementedInSystem As Boolean
    Private m_IsTypeChangeAllowed As Boolean

#End Region

#Region "Data Properties"

    ''' <summary>
    ''' Nothing means the next read of RiskFactors fetches the list from the service again.
    ''' </summary>
    Private m_RiskFactors As List(Of RiskFactor)


    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property
    ''' <summary>
    ''' List of Risk Codes
    ''' </summary>
    Public Property RiskCodes() As ObservableCollection(Of RiskCodeDetails)
        Get
            Return m_RiskCodes
        End Get
        Set(ByVal value As ObservableCollection(Of RiskCodeDetails))
            m_RiskCodes = value
            RaisePropertyChanged("RiskCodes")
        End Set
    End Property


    ''' <summary>
    ''' The currently selected Risk Code
    ''' </summary>
    Public Property CurrentRiskCode() As RiskCodeDetails
        Get
            Return m_CurrentRiskCode
        End Get
        Set(ByVal value As RiskCodeDetails)
            ' Setting Nothing keeps the previous field values and raises only CurrentRiskCode.
            m_CurrentRiskCode = value

            If m_CurrentRiskCode IsNot Nothing Then

                ' The fields are written directly instead of through the properties, because the
                ' IsHighRisk, IsActive and RiskType setters set PageIsDirty and selecting a row
                ' alone should not.
                m_ID = m_CurrentRiskCode.ID
                m_Code = m_CurrentRiskCode.Code
                m_DisplayCode = m_CurrentRiskCode.DisplayCode
                m_Description = m_CurrentRiskCode.Description
                m_IsActive = m_CurrentRiskCode.IsActive
                m_IsHighRisk = m_CurrentRiskCode.IsHighRisk
                m_IsImplementedInSystem = m_CurrentRiskCode.IsImplementedInSystem

                Dim thisRiskCodeID = ID
                Dim factorToCheck = (From _I In RiskFactors
                          Where _I.RiskCode.ID = thisRiskCodeID
                          Select _I.RiskFactorAssignmentTypeID)
                ' This is the assignment type ID of the first risk factor for this code. If no
                ' factor refers to the code, f_id is the default value of its type, and m_RiskType
                ' becomes Nothing unless a type has that ID.
                Dim f_id = factorToCheck.FirstOrDefault

                m_RiskType = (From _T In m_RiskTypes
                              Where _T.ID = f_id
                              Select _T).FirstOrDefault

                ' The name "RiskCode" is raised because that is the property that exposes m_Code.
                ' IsTypeChangeAllowed is raised because it is derived from the two flags just
                ' copied.
                RaisePropertyChanged("RiskType", "IsImplementedInSystem", "IsActive", "Description", "RiskCode", "DisplayCode", "IsTypeChangeAllowed", "IsHighRisk")
            End If

            RaisePropertyChanged("CurrentRiskCode")
        End Set
    End Property


    Property RiskCode() As String
        Get
            Return m_Code
        End Get
        Set(ByVal value As String)
            m_Code = value
            RaisePropertyChanged("RiskCode")
        End Set
    End Property
    Property DisplayCode() As String
        Get
            Return m_DisplayCode
        End Get
        Set(ByVal value As String)
            m_DisplayCode = value
            RaisePropertyChanged("DisplayCode")
        End Set
    End Property
    Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
            RaisePropertyChanged("Description")
        End Set
    End Property

    Property IsHighRisk() As Boolean
        Get
            Return m_IsHighRisk
        End Get
        Set(ByVal value As Boolean)
            ' PageIsDirty is set only on a real change; for example, setting True when the flag is
            ' already True leaves the page clean.
            If m_IsHighRisk.Equals(value) = False Then
                PageIsDirty = True
            End If
            m_IsHighRisk = value
            RaisePropertyChanged("IsHighRisk")
        End Set
    End Property
    Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
        Set(ByVal value As Boolean)
            If m_IsActive.Equals(value) = False Then
                PageIsDirty = True
            End If
            m_IsActive = value
            ' IsTypeChangeAllowed is raised too because it is computed from IsActive.
            RaisePropertyChanged("IsActive", "IsTypeChangeAllowed")
        End Set
    End Property


    Property RiskType() As Lookup.RiskFactorAssignmentType
        Get
            Return m_RiskType
        End Get
        Set(ByVal value As Lookup.RiskFactorAssignmentType)
            ' Unlike the flag setters, this marks the page dirty even when the same type is set
            ' again.
            PageIsDirty = True
            m_RiskType = value
            RaisePropertyChanged("RiskType")
        End Set
    End Property


    ''' <summary>
    ''' List of Risk Factors
    ''' </summary>

    Public Property RiskFactors() As List(Of RiskFactor)
        Get
            ' The first read fetches the factors and later reads reuse that list. The setter
            ' raises no notification.
            If (m_RiskFactors Is Nothing) Then
                m_RiskFactors = DataServicesFactory.GetCertificationDataService().GetRiskFactors()
            End If

            Return m_RiskFactors
        End Get
        Set(ByVal value As List(Of RiskFactor))
            m_RiskFactors = value
        End Set
    End Property

    ''' <summary>Available Risk Code Risk Types </summary>
    Property RiskTypes() As List(Of Lookup.RiskFactorAssignmentType)
        Get
            Return m_RiskTypes
        End Get
        Set(ByVal value As List(Of Lookup.RiskFactorAssignmentType))
            m_RiskTypes = value
            RaisePropertyChanged("RiskTypes")
        End Set
    End Property


    Property IsImplementedInSystem() As Boolean
        Get
            Return m_IsImplementedInSystem
        End Get
        Set(ByVal value As Boolean)
            ' Changing this flag neither marks the page dirty nor gets sent by OnSave.
            m_IsImplementedInSystem = value
            RaisePropertyChanged("IsImplementedInSystem")
        End Set
    End Property


    Public ReadOnly Property IsTypeChangeAllowed() As Boolean
        Get
            ' For example, a code that is implemented but inactive gives False.
            Return m_IsImplementedInSystem AndAlso m_IsActive
        End Get
    End Property




#End Region

#Region "standard constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="RiskCodeMaintenance" /> class.
    ''' </summary>
    Public Sub New()
        ' The first read of RiskFactors inside this loop fetches and caches the factor list, and
        ' each later code reuses it.
        For Each _C In DataServicesFactory.GetCertificationDataService().GetRiskCodes()
            Dim thisRiskCode = _C
            Dim assignmentType = (From _I In RiskFactors
                          Where _I.RiskCode.ID = thisRiskCode.ID
                          Select _I.RiskFactorAssignmentType).FirstOrDefault

            Dim assignmentTypeLookup = New Lookup.RiskFactorAssignmentType(assignmentType)

            m_RiskCodes.Add(New RiskCodeDetails() With {.ID = _C.ID, .Code = _C.Code, .DisplayCode = _C.DisplayRiskCode, .Description = _C.Description, .IsHighRisk = _C.IsHighRisk, .IsActive = _C.IsActive, .RiskType = assignmentTypeLookup, .IsImplementedInSystem = _C.IsImplementedInSystem})
        Next

        ' The types are built after the rows and before the selection, because the CurrentRiskCode
        ' setter searches m_RiskTypes.
        Dim rt = Tormevo.Model.RiskCode.GetRiskFactorAssignmentTypes()

        RiskTypes = New List(Of Lookup.RiskFactorAssignmentType)(From _T In rt Select New Lookup.RiskFactorAssignmentType(_T))

        Me.HelpLink = Help.Maintain_Risk_Codes

        ' The service must return at least one risk code, because indexing an empty collection at
        ' 0 throws.
        CurrentRiskCode = RiskCodes(0)

    End Sub



#End Region

#Region "Command Properties"

    ''' <summary>Command to save the current risk code</summary>
    Public ReadOnly Property BPSaveCommand() As System.Windows.Input.ICommand
        Get
            ' Each read of this property returns a new RelayCommand.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>Command to cancel changes to the current risk code</summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


#End Region

#Region "methods"
    ''' <summary>
    ''' Reloads the rows after a save. Clearing m_RiskFactors makes the first read in the loop fetch
    ''' the factors again. RiskCodes is replaced with an empty collection, and a change notification
    ''' is raised after every row is added. CurrentRiskCode is not reset, so it still refers to an
    ''' item from the old collection, and the edit fields keep their current values.
    ''' </summary>
    Public Sub LoadRiskCodes()

        Dim c_ds As ICertificationDataService = DataServicesFactory.GetCertificationDataService()

        m_RiskFactors = Nothing

        RiskCodes = New ObservableCollection(Of RiskCodeDetails)

        For Each _C In c_ds.GetRiskCodes

            Dim thisRiskCode = _C
            Dim assignmentType = (From _I In RiskFactors
                          Where _I.RiskCode.ID = thisRiskCode.ID
                          Select _I.RiskFactorAssignmentType).FirstOrDefault

            Dim assignmentTypeLookup = New Lookup.RiskFactorAssignmentType(assignmentType)

            RiskCodes.Add(New RiskCodeDetails() With {.ID = _C.ID, .Code = _C.Code, .DisplayCode = _C.DisplayRiskCode, .Description = _C.Description, .IsHighRisk = _C.IsHighRisk, .IsActive = _C.IsActive, .RiskType = assignmentTypeLookup, .IsImplementedInSystem = _C.IsImplementedInSystem})

            RaisePropertyChanged("RiskCodes")

        Next

    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)

        ' With no unsaved changes, navigates back without asking.
        If PageIsDirty Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Save Changes?", MessageBoxButton.YesNoCancel, MessageBoxImage.Question, AddressOf OnCancelConfirm, False)
        Else
            EventAggregatorservice.EventService.[GetEvent](Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Yes saves but does not navigate. No discards the changes and navigates back. Cancel does
    ''' nothing, so the user stays on the page.
    ''' </summary>
    Private Function OnCancelConfirm(ByVal e As MessageBoxButtonPressedEventArgs) As MessageBoxVM.AButtonPressedEventHandler

        If e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            PageIsDirty = False
            EventAggregatorservice.EventService.[GetEvent](Of NavigationManagerNavigateBackEvent).Publish(Nothing)
        End If

    End Function


    ''' <summary>
    ''' Saves the changes made to the RiskCode made by the user.
    ''' </summary>
    ''' <param name="param"></param>
    Private Sub OnSave(ByVal param As Object)
        ' Nothing is sent unless a flag or the type changed. RiskType must be set here, because
        ' its ID is read directly.
        If PageIsDirty Then

            Dim UpdateStatus = Tormevo.Model.RiskCode.UpdateRiskCodeAndRiskAssignmentType(ID, IsHighRisk, IsActive, RiskType.ID)

            If UpdateStatus Then
                LoadRiskCodes()
                ' RiskFactors is raised because LoadRiskCodes fetched a new list.
                RaisePropertyChanged("RiskFactors", "RiskCodes")

                ' The dirty flag is cleared only when the update succeeds. A failed save leaves
                ' the page dirty, so a later cancel still asks.
                PageIsDirty = False

                Dim args As StatusMessageEventArgs = New StatusMessageEventArgs("Risk Code saved successfully", StatusMessageTypeEnum.Informational)
                EventAggregatorservice.EventService.[GetEvent](Of ShowStatusMessageBoxEvent)().Publish(args)

            Else

                Dim args As StatusMessageEventArgs = New StatusMessageEventArgs("Risk Code not saved.", StatusMessageTypeEnum.Warning)
                EventAggregatorservice.EventService.[GetEvent](Of ShowStatusMessageBoxEvent)().Publish(args)

            End If


        End If
    End Sub
#End Region



End Class
