#Region "Imports"

Imports System.Collections.ObjectModel
Imports Tormevo.Framework.ValueCache
Imports Tormevo.Model
Imports Tormevo.Model.AppointmentModule
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Microsoft.Practices.Composite.Presentation.Regions

#End Region

Partial Public Class AppointmentSlotTemplateManagement
    Inherits ViewModelBase

    Implements ISavable

#Region "Constructors"

    Public Sub New(ByVal TemplateOption As Model.AppointmentModule.TemplateType)
        m_AppointmentTemplateType = TemplateOption
        ' The appointment types are shown in DisplayOrder, and each one is wrapped so it can
        ' be selected independently.
        m_AppointmentTypes = New ObservableCollection(Of MultiSelectAppointmentType)((From _AT As Model.AppointmentType In Model.Clinic.Current.AppointmentTypes Order By _AT.DisplayOrder Select New MultiSelectAppointmentType(_AT)).ToList())
        ' These wrappers are built from the AppointmentTypeItem rather than reusing the
        ' objects from m_AppointmentTypes. Selection in the overbooking list therefore stays
        ' separate from the main list, and each list gets its own handler below. This must run
        ' after m_AppointmentTypes is filled, because it filters that list by
        ' IsOverbookingAllowed.
        m_OverbookingAppointmentTypes = New ObservableCollection(Of MultiSelectAppointmentType)((From _AT As MultiSelectAppointmentType In m_AppointmentTypes Where _AT.IsOverbookingAllowed Select New MultiSelectAppointmentType(_AT.AppointmentTypeItem)).ToList())
        ' The list is created before Initialize and before the handlers below are attached to
        ' it.
        m_ManageAppointmentSlotTemplates = New ManageTemplateList(m_AppointmentTemplateType)
        ' Call Initialize here
        Initialize()

        ' Initialize is only called once, so we must place any
        ' code that must run on initialize below

        GetTemplateTitle()

        ' Subscribe to changes of selected template changed in the library list box
        AddHandler m_ManageAppointmentSlotTemplates.SelectedTemplateItemChanged, AddressOf OnSelectedTemplateItemChanged
        ' Subscribe to changes in template list expansions in the library list box
        AddHandler m_ManageAppointmentSlotTemplates.TemplateListExpansionChanged, AddressOf OnTemplateListExpansionChanged
        ' Subscribing to the SelectionChanged event on each appointment type item
        For Each M As MultiSelectAppointmentType In AppointmentTypes
            ' Handlers are attached only after Initialize and GetTemplateTitle have run, so
            ' events raised during those calls are not handled here.
            AddHandler M.AppointmentTypeSelectionChanged, AddressOf OnAppointmentTypeSelectionChanged
        Next
        For Each M As MultiSelectAppointmentType In OverbookingAppointmentTypes
            AddHandler M.AppointmentTypeSelectionChanged, AddressOf OnOverbookingAppointmentTypeSelectionChanged
        Next
    End Sub

#End Region

#Region "Private Member Variables"
    Private m_AppointmentTemplateType As TemplateType
    Private m_SelectedTemplateTitle As String = String.Empty
    Private m_AppointmentSlotTemplate As Model.AppointmentSlotTemplate
    Private m_SeletectedDayTitle As String = String.Empty
    Private m_ManageAppointmentSlotTemplates As ManageTemplateList
    Private m_AppointmentDetails As ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
    Private m_SelectedAppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
    Private m_AppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
    Private m_OverbookingAppointmentDetails As ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
    Private m_SelectedOverbookingAppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
    Private m_OverbookingAppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
    Private m_DaySettings As ObservableCollection(Of TemplateDayInfo)
    Private m_AppointmentLanguages As ObservableCollection(Of Object)
    Private m_OverbookingLanguages As ObservableCollection(Of Object)
    Private m_SelectedAppointmentLanguages As ObservableCollection(Of Object)
    Private m_SelectedOverbookingLanguages As ObservableCollection(Of Object)
    Private m_IsNewTemplate As Boolean
    Private m_OriginalAppointmentSlotTemplate As Model.AppointmentSlotTemplate
    Private m_WICStaffs As ObservableCollection(Of WICStaff)
    Private m_GenericStaffRoles As ObservableCollection(Of GenericStaffRole)
    Private m_SelectedWICStaff As WICStaff
    Private m_SelectedGenericStaffRole As GenericStaffRole
    Private m_AppointmentSlotTemplateTimeSlots As TemplateWeekDetails
    Private m_SelectedDayTitle As String
    Private m_IsApplyToAllSelected As Boolean
    Private m_IsApplyToWorkingDaysOnlySelected As Boolean
    Private m_CanUserAddAppointmentDetails As Boolean = True
    Private m_CanUserAddOverbookingAppointmentDetails As Boolean = True
    Private m_IsTimeSlotsGettingModifiedOrAdded As Boolean
    Private m_IsOverbookingTimeSlotsGettingModifiedOrAdded As Boolean
    Private m_InternalTemplateSelectionChange As Boolean = False
    Private m_InternalTemplateExpansion As Boolean = False
    Private m_DaySpecificTimeSlotPropertyChanged As Boolean = False
    Private m_AppointmentTypes As ObservableCollection(Of MultiSelectAppointmentType)
    Private m_OverbookingAppointmentTypes As ObservableCollection(Of MultiSelectAppointmentType)
    Private m_SelectedStartTime As TimeSpan?
    Private m_SelectedEndTime As TimeSpan?
    Private m_NumberOfConcurrentSlots As Integer?
    Private m_NumberOfOpenAccessSlots As Integer?
    Private m_PercentageOfOpenAccess As Integer?
    Private m_CanBeBookedOnline As Boolean
    Private m_SelectedOverbookingStartTime As TimeSpan?
    Private m_SelectedOverbookingEndTime As TimeSpan?
    Private m_NumberOfOverbookingSlots As Integer?
    Private m_SelectedAppointmentTimeSlotIndex As Integer?
    Private m_TimeSlotPageDirty As Boolean
    Private m_OverbookingTimeSlotPageDirty As Boolean
    Private m_IsWeekDaySelectionChangeInProgress As Boolean
    Private m_PageID As Integer = 30005

    'Private member for AuditDetailsVM
    Private m_AuditDetailsVM As AuditDetails
    Private m_ThreadedCommentsVM As ThreadedComments

#End Region


    ''' <summary>
    ''' Gets The ManageAppointmentSlotTemplates.
    ''' </summary>
    Public ReadOnly Property ManageAppointmentSlotTemplates As ManageTemplateList
        Get
            Return m_ManageAppointmentSlotTemplates
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets The SelectedTemplateTitle.
    ''' </summary>
    Public Property SelectedTemplateTitle As String
        Get
            Return m_SelectedTemplateTitle
        End Get
        Set(ByVal value As String)
            m_SelectedTemplateTitle = value
            RaisePropertyChanged("SelectedTemplateTitle")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The TemplateName.
    ''' </summary>
    Public Property TemplateName As String
        Get
            ' Requires m_AppointmentSlotTemplate to be set; every template-backed property
            ' throws if it is Nothing.
            Return m_AppointmentSlotTemplate.Name
        End Get
        Set(ByVal value As String)
            ' Errors for this field are rebuilt from the current value on each set. Without
            ' this clear, a NameRequired or DuplicateName error from an earlier value would
            ' remain.
            ClearValidationErrors("TemplateName")
            m_AppointmentSlotTemplate.Name = value

            ' This code is intended to perform a simple 'IsRequired' validation on the TemplateName.
            If String.IsNullOrEmpty(value) Then
                AddValidationError("TemplateName", StringTable.Appointment.Templates.ValidationErrorMessages.NameRequired, MessageType.Erratum)
            Else ' IF the Template Name is populated then see if it's a duplicate
                ' Check for duplicate names
                If ManageAppointmentSlotTemplates.CheckIfTemplateNameIsAlreadyExists(value) Then
                    AddValidationError("TemplateName", StringTable.Appointment.Templates.ValidationErrorMessages.DuplicateName, MessageType.Erratum)
                End If
            End If

            ' Visibility reflects errors on every field, not only on TemplateName.
            IsValidationErrorSummaryVisible = Me.ValidationErrors.Count > 0

            ' Any assignment marks the page dirty, even when the value is invalid or
            ' unchanged.
            PageIsDirty = True
            RaisePropertyChanged("TemplateName")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The TemplateDescription.
    ''' </summary>
    Public Property TemplateDescription As String
        Get
            Return m_AppointmentSlotTemplate.Description
        End Get
        Set(ByVal value As String)
            m_AppointmentSlotTemplate.Description = value
            PageIsDirty = True
            RaisePropertyChanged("TemplateDescription")
        End Set
    End Property

    ''' <summary>
    ''' Gets The AppointmentTemplateDurationType.
    ''' </summary>
    Public ReadOnly Property AppointmentTemplateDurationType As Model.AppointmentModule.AppointmentTemplateDurationType
        Get
            Return m_AppointmentSlotTemplate.AppointmentTemplateDurationType
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets The IsEnabled.
    ''' </summary>
    Public Property IsEnabled As Boolean
        Get
            Return m_AppointmentSlotTemplate.IsEnabled
        End Get
        Set(ByVal value As Boolean)
            m_AppointmentSlotTemplate.IsEnabled = value
            PageIsDirty = True
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Gets The IsNumberTemplate value.
    ''' </summary>
    Public ReadOnly Property IsNumberTemplate As Boolean
        Get
            Return m_AppointmentSlotTemplate.IsNumberTemplate
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the Clinic is an OpenAccess Clinic or not
    ''' </summary>
    Public ReadOnly Property IsOpenAccessClinic As Boolean
        Get
            ' A configuration value of Nothing is treated as a clinic without open access.
            If Model.Clinic.Current.Configuration.IsOpenAccessOperation.HasValue AndAlso Model.Clinic.Current.Configuration.IsOpenAccessOperation.Value Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets The CanHandleHighRisk.
    ''' </summary>
    Public Property CanHandleHighRisk As Boolean
        Get
            Return m_AppointmentSlotTemplate.CanHandleHighRisk
        End Get
        Set(ByVal value As Boolean)
            m_AppointmentSlotTemplate.CanHandleHighRisk = value
            PageIsDirty = True
            RaisePropertyChanged("CanHandleHighRisk")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The AppointmentLanguages.
    ''' </summary>
    Public Property AppointmentLanguages As ObservableCollection(Of Object)
        Get
            Return m_AppointmentLanguages
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_AppointmentLanguages = value
            RaisePropertyChanged("AppointmentLanguages")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The SelectedAppointmentLanguages.
    ''' </summary>
    Public Property SelectedAppointmentLanguages As ObservableCollection(Of Object)
        Get
            Return m_SelectedAppointmentLanguages
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_SelectedAppointmentLanguages = value
            RaisePropertyChanged("SelectedAppointmentLanguages")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The OverbookingLanguages.
    ''' </summary>
    Public Property OverbookingLanguages As ObservableCollection(Of Object)
        Get
            Return m_OverbookingLanguages
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_OverbookingLanguages = value
            RaisePropertyChanged("OverbookingLanguages")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The SelectedOverbookingLanguages.
    ''' </summary>
    Public Property SelectedOverbookingLanguages As ObservableCollection(Of Object)
        Get
            Return m_SelectedOverbookingLanguages
        End Get
        Set(ByVal value As ObservableCollection(Of Object))
            m_SelectedOverbookingLanguages = value
            RaisePropertyChanged("SelectedOverbookingLanguages")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The IsNewTemplate.
    ''' </summary>
    Public Property IsNewTemplate As Boolean
        Get
            Return m_IsNewTemplate
        End Get
        Set(ByVal value As Boolean)
            m_IsNewTemplate = value
            RaisePropertyChanged("IsNewTemplate")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets app detail time slots
    ''' </summary>
    Public Property AppointmentDetails As ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
        Get
            Return m_AppointmentDetails
        End Get
        Set(ByVal value As ObservableCollection(Of AppointmentSlotTemplateTimeSlot))
            m_AppointmentDetails = value
            RaisePropertyChanged("AppointmentDetails")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the selected appointment time slot
    ''' </summary>
    Public Property SelectedAppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
        Get
            Return m_SelectedAppointmentTimeSlot
        End Get
        Set(ByVal value As AppointmentSlotTemplateTimeSlot)
            m_SelectedAppointmentTimeSlot = value
            RaisePropertyChanged("SelectedAppointmentTimeSlot")
            ' Clearing the selection does not call the change handler, so the editor fields
            ' keep their last values. The property change is raised before the handler runs.
            If value IsNot Nothing Then
                OnSelectedAppointmentTimeSlotChanged(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets OverBooking app detail time slots
    ''' </summary>
    Public Property OverbookingAppointmentDetails As ObservableCollection(Of AppointmentSlotTemplateTimeSlot)
        Get
            Return m_OverbookingAppointmentDetails
        End Get
        Set(ByVal value As ObservableCollection(Of AppointmentSlotTemplateTimeSlot))
            m_OverbookingAppointmentDetails = value
            RaisePropertyChanged("OverbookingAppointmentDetails")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets selected Overbooking appointment time slot
    ''' </summary>
    Public Property SelectedOverbookingAppointmentTimeSlot As AppointmentSlotTemplateTimeSlot
        Get
            Return m_SelectedOverbookingAppointmentTimeSlot
        End Get
        Set(ByVal value As AppointmentSlotTemplateTimeSlot)
            m_SelectedOverbookingAppointmentTimeSlot = value
            RaisePropertyChanged("SelectedOverbookingAppointmentTimeSlot")
            ' As with the main list, the handler runs only for a real selection.
            If value IsNot Nothing Then
                OnSelectedOverbookingAppointmentTimeSlotChanged(value)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the collection of WICStaffs.
    ''' </summary>
    Public Property WICStaffs As ObservableCollection(Of AppointmentModule.WICStaff)
        Get
            Return m_WICStaffs
        End Get
        Set(ByVal value As ObservableCollection(Of AppointmentModule.WICStaff))
            m_WICStaffs = value
            RaisePropertyChanged("WICStaffs")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets SelectedWICStaff
    ''' </summary>
    Public Property SelectedWICStaff As AppointmentModule.WICStaff
        Get
            Return m_SelectedWICStaff
        End Get
        Set(ByVal value As AppointmentModule.WICStaff)
            ' This field's errors are cleared first, so number templates, which add none, end
            ' up with no staff error at all.
            ClearValidationErrors("SelectedWICStaff")
            m_SelectedWICStaff = value
            ' WIC Staff / Generic Staff is only required if this is not a Number Template
            If IsNumberTemplate = False Then
                ' For templates that are not number templates, at least one of WICStaff or
                ' GenericStaffRole must be chosen. The error is attached to the field being
                ' set, not to both.
                If (value Is Nothing AndAlso m_SelectedGenericStaffRole Is Nothing) Then
                    AddValidationError("SelectedWICStaff", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WICStaffOrGenericStaffRoleRequired, MessageType.Erratum)
                Else
                    ' AndAlso binds tighter than OrElse. The test reads as (this is set and
                    ' the other has an error) OrElse (this is Nothing, the other is set and
                    ' the other has an error). In both cases at least one field now has a
                    ' value. The "required" error may sit on whichever field was emptied last,
                    ' so it is cleared from the other field here.
                    If value IsNot Nothing AndAlso HasError("SelectedGenericStaffRole") OrElse value Is Nothing AndAlso m_SelectedGenericStaffRole IsNot Nothing AndAlso HasError("SelectedGenericStaffRole") Then
                        ' Both can not be populated to the other fields validation message will be remove from both fields 
                        ClearValidationErrors("SelectedGenericStaffRole")
                        ' The other property is raised so its bound control drops the cleared
                        ' error.
                        RaisePropertyChanged("SelectedGenericStaffRole")
                    End If
                End If
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedWICStaff")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The GenericStaffRoles.
    ''' </summary>
    Public Property GenericStaffRoles As ObservableCollection(Of AppointmentModule.GenericStaffRole)
        Get
            Return m_GenericStaffRoles
        End Get
        Set(ByVal value As ObservableCollection(Of AppointmentModule.GenericStaffRole))
            m_GenericStaffRoles = value
            RaisePropertyChanged("GenericStaffRoles")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The SelectedGenericStaffRole object.
    ''' </summary>
    Public Property SelectedGenericStaffRole As AppointmentModule.GenericStaffRole
        Get
            Return m_SelectedGenericStaffRole
        End Get
        Set(ByVal value As AppointmentModule.GenericStaffRole)
            ClearValidationErrors("SelectedGenericStaffRole")
            m_SelectedGenericStaffRole = value
            ' WIC Staff / Generic Staff is only required if this is not a Number Template
            If IsNumberTemplate = False Then
                If (value Is Nothing AndAlso m_SelectedWICStaff Is Nothing) Then
                    AddValidationError("SelectedGenericStaffRole", StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.WICStaffOrGenericStaffRoleRequired, MessageType.Erratum)
                Else
                    ' Mirrors the SelectedWICStaff setter, so either field can satisfy the
                    ' rule and clear the other's error.
                    If value IsNot Nothing AndAlso HasError("SelectedWICStaff") OrElse value Is Nothing AndAlso m_SelectedWICStaff IsNot Nothing AndAlso HasError("SelectedWICStaff") Then
                        ' Both can not be populated to the other fields validation message will be remove from both fields 
                        ClearValidationErrors("SelectedWICStaff")
                        RaisePropertyChanged("SelectedWICStaff")
                    End If
                End If
            End If
            PageIsDirty = True
            RaisePropertyChanged("SelectedGenericStaffRole")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The DaySettings.
    ''' </summary>
    Public Property DaySettings As ObservableCollection(Of TemplateDayInfo)
        Get
            Return m_DaySettings
        End Get
        Set(ByVal value As ObservableCollection(Of TemplateDayInfo))
            m_DaySettings = value
        End Set
    End Property

    ''' <summary>
    ''' Gets IsDayTemplate
    ''' </summary>
    Public ReadOnly Property IsDayTemplate As Boolean
        Get
            ' Duration type ID 1 is a day template and 2 is a week template. Any other ID
            ' makes both IsDayTemplate and IsWeekTemplate False.
            Return m_AppointmentSlotTemplate.AppointmentTemplateDurationTypeID = Model.AppointmentModule.AppointmentTemplateDurationType.Day
        End Get
    End Property

    ''' <summary>
    ''' Gets The IsWeekTemplate.
    ''' </summary>
    Public ReadOnly Property IsWeekTemplate As Boolean
        Get
            Return m_AppointmentSlotTemplate.AppointmentTemplateDurationTypeID = Model.AppointmentModule.AppointmentTemplateDurationType.Week
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets The AppointmentSlotTemplateTimeSlots.
    ''' </summary>
    Public Property AppointmentSlotTemplateTimeSlots As TemplateWeekDetails
        Get
            Return m_AppointmentSlotTemplateTimeSlots
        End Get
        Set(ByVal value As TemplateWeekDetails)
            m_AppointmentSlotTemplateTimeSlots = value
            RaisePropertyChanged("AppointmentSlotTemplateTimeSlots")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The IsApplyToAllSelected.
    ''' </summary>
    Public Property IsApplyToAllSelected As Boolean
        Get
            Return m_IsApplyToAllSelected
        End Get
        Set(ByVal value As Boolean)
            ' Start special code -- to mimic radio button behaviour. 
            ' Needs to set other radio button on the check change event(IsApplyToWorkingDaysOnlySelected)
            ' and needs to reset the same on uncheck event(here) to avoid the false invoke of the optionset
            If m_IsApplyToWorkingDaysOnlySelected = True AndAlso m_IsApplyToAllSelected = False AndAlso value = True Then ' checking if not check there is already value else no need to reset.
                m_IsApplyToWorkingDaysOnlySelected = False
            End If
            ' End special code -- to mimic radio button behaviour.
            m_IsApplyToAllSelected = value
            ' Both names are raised because the other backing field may have changed without
            ' going through its own setter.
            RaisePropertyChanged("IsApplyToAllSelected", "IsApplyToWorkingDaysOnlySelected")
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets The IsApplyToWorkingDaysOnlySelected.
    ''' </summary>
    Public Property IsApplyToWorkingDaysOnlySelected As Boolean
        Get
            Return m_IsApplyToWorkingDaysOnlySelected
        End Get
        Set(ByVal value As Boolean)
            ' Start special code -- to mimic radio button behaviour. 
            ' Needs to set other radio button on the check change event (IsApplyToAllSelected)
            ' and needs to reset the same on uncheck event(here). 
            If m_IsApplyToAllSelected = True AndAlso m_IsApplyToWorkingDaysOnlySelected = False AndAlso value = True Then ' Setting other radio button only when there was some value already otherwise no need to reset
                ' Same rule as in IsApplyToAllSelected, mirrored.
                m_IsApplyToAllSelected = False
            End If
            ' End special code -- to mimic radio button behaviour.
            m_IsApplyToWorkingDaysOnlySelected = value
            ' Both names are raised for the same reason as in IsApplyToAllSelected.
            RaisePropertyChanged("IsApplyToAllSelected", "IsApplyToWorkingDaysOnlySelected")
        End Set
    End Property

    ''' <summary>
    ''' Gets whether any week day is selected from the list of defined week days
    ''' </summary>
    Public ReadOnly Property IsAnyWeekDaySelected As Boolean
        Get
            ' Day templates always report False here, and so does a week template whose
            ' AppointmentSlotTemplateTimeSlots is Nothing.
            If Not IsDayTemplate AndAlso AppointmentSlotTemplateTimeSlots IsNot Nothing Then
                Return AppointmentSlotTemplateTimeSlots.TimeSlots.Any(Function(_TS As TemplateDayInfo) _TS.IsSelected)
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets selected day title
    ''' </summary>
    Public Property SelectedDayTitle As String
        Get
            Return m_SelectedDayTitle
        End Get
        Set(ByVal value As String)
            m_SelectedDayTitle = value
            RaisePropertyChanged("SelectedDayTitle")
        End Set
    End Property

    ''' <summary>
    ''' Indicates weather there is any pending creating template for TimeSlotPage or OverbookingTimeSlotPage
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            ' The page counts as dirty if the template fields, the time-slot editor or the
            ' overbooking editor has unsaved input.
            If m_PageIsDirty Then
                Return True
            ElseIf m_TimeSlotPageDirty Or m_OverbookingTimeSlotPageDirty Then
                Return True
            End If
            Return False
        End Get
        Set(value As Boolean)
            ' Setting True only marks the template fields. Setting False also clears both
            ' editor flags, so one reset after save or cancel clears every page.
            m_PageIsDirty = value
            If Not value Then
                m_TimeSlotPageDirty = value
                m_OverbookingTimeSlotPageDirty = value
            End If
            ' The base flag receives the value passed in, not the combined result of the
            ' getter.
            MyBase.PageIsDirty = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the AppointmentTypes
    ''' </summary>
    Public ReadOnly Property AppointmentTypes As ObservableCollection(Of MultiSelectAppointmentType)
        Get
            Return m_AppointmentTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets OverbookAppointmentTypes
    ''' </summary>
    Public ReadOnly Property OverbookingAppointmentTypes As ObservableCollection(Of MultiSelectAppointmentType)
        Get
            Return m_OverbookingAppointmentTypes
        End Get
    End Property

    ''' <summary>
    ''' Returns "Update" if SelectedAppointmentTimeSlot is not Nothing else retruns "Add"
    ''' </summary>
    Public ReadOnly Property AppointmentDetailSaveButtonTitle As String
        Get
            ' The button title and IsAppointmentDetailsInAddMode both depend only on whether a
            ' time slot is selected.
            If Me.m_SelectedAppointmentTimeSlot IsNot Nothing Then
                Return "Update"
            Else
                Return "Add"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns "Update" if SelectedOverbookingAppointmentTimeSlotis not Nothing else retruns "Add"
    ''' </summary>
    Public ReadOnly Property OverbookingAppointmentDetailSaveButtonTitle As String
        Get
            If Me.m_SelectedOverbookingAppointmentTimeSlot IsNot Nothing Then
                Return "Update"
            Else
                Return "Add"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets whether Appointment detail is in Add mode (i,e the SelectedAppointmnentDetail is Nothing)
    ''' </summary>
    Public ReadOnly Property IsAppointmentDetailsInAddMode As Boolean
        Get
            Return If(Me.m_SelectedAppointmentTimeSlot Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Gets whether Overbooking Appointment detail is in Add mode (i,e the SelectedOverbookingAppointmnentDetail is Nothing)
    ''' </summary>
    Public ReadOnly Property IsOverbookingAppointmentDetailInAddMode As Boolean
        Get
            Return If(Me.m_SelectedOverbookingAppointmentTimeSlot Is Nothing, True, False)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Selected StartTime for a TimeSlot
    ''' </summary>
    Public Property SelectedStartTime As TimeSpan?
        Get
            Return m_SelectedStartTime
        End Get
        Set(value As TimeSpan?)
            m_SelectedStartTime = value
            ' The time-slot page has its own dirty flag, which bypasses the PageIsDirty
            ' setter. "PageIsDirty" is therefore raised by hand below so bindings re-read the
            ' combined getter.
            m_TimeSlotPageDirty = True
            ' Validate the SelectedStartTime
            Dim res As Integer = ValidateSelectedStartTime()
            RaisePropertyChanged("PageIsDirty", "SelectedStartTime")
            ' NumberOfOpenAccessSlots is Integer?, so Nothing > 0 yields Nothing, which If
            ' treats as False. Open access is re-validated only when ValidateSelectedStartTime
            ' returns 0 and a positive count is entered.
            If (res = 0 AndAlso If(Me.NumberOfOpenAccessSlots > 0, True, False)) Then
                ValidateNumberOfOpenAccessSlots()
                RaisePropertyChanged("NumberOfOpenAccessSlots")
            End If

            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the Selected EndTime for a TimeSlot
    ''' </summary>
    Public Property SelectedEndTime As TimeSpan?
        Get
            Return m_SelectedEndTime
        End Get
        Set(value As TimeSpan?)
            m_SelectedEndTime = value
            m_TimeSlotPageDirty = True
            ' Validate the SelectedEndTime
            Dim res As Integer = ValidateSelectedEndTime()
            RaisePropertyChanged("PageIsDirty", "SelectedEndTime")
            ' Same rule as for the start time: the open-access count is re-checked only after
            ' a 0 result and with a positive count.
            If (res = 0 AndAlso If(Me.NumberOfOpenAccessSlots > 0, True, False)) Then
                ValidateNumberOfOpenAccessSlots()
                RaisePropertyChanged("NumberOfOpenAccessSlots")
            End If

            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the NumberOfConcurrentSlots
    ''' </summary>
    Public Property NumberOfConcurrentSlots As Integer?
        Get
            Return m_NumberOfConcurrentSlots
        End Get
        Set(value As Integer?)
            m_NumberOfConcurrentSlots = value
            m_TimeSlotPageDirty = True

            ' Validating NumberOfConcurrentSlots
            ValidateNumberOfConcurrentSlots()
            RaisePropertyChanged("PageIsDirty", "NumberOfConcurrentSlots")

            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the NumberOfOpenAccessSlots
    ''' </summary>
    Public Property NumberOfOpenAccessSlots As Integer?
        Get
            Return m_NumberOfOpenAccessSlots
        End Get
        Set(value As Integer?)
            m_NumberOfOpenAccessSlots = value
            m_TimeSlotPageDirty = True
            'validate NumberOfOpenAccessSlots
            ValidateNumberOfOpenAccessSlots()
            RaisePropertyChanged("PageIsDirty", "NumberOfOpenAccessSlots")

            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the PercentageOfOpenAccess
    ''' </summary>
    Public Property PercentageOfOpenAccess As Integer?
        Get
            Return m_PercentageOfOpenAccess
        End Get
        Set(value As Integer?)
            m_PercentageOfOpenAccess = value
            m_TimeSlotPageDirty = True
            'validate PercentageOfOpenAccess
            ValidateNumberOfOpenAccessSlots()
            RaisePropertyChanged("PageIsDirty", "PercentageOfOpenAccess")
            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the CanBeBookedOnline value
    ''' </summary>
    Public Property CanBeBookedOnline As Boolean
        Get
            Return m_CanBeBookedOnline
        End Get
        Set(value As Boolean)
            m_CanBeBookedOnline = value
            m_TimeSlotPageDirty = True
            If value = True Then
                ' Online booking is validated only when it is switched on. Switching it off
                ' removes its own errors.
                ValidateCanBeBookedOnline()
            Else
                ClearValidationErrors("CanBeBookedOnline")
                ' Turning online booking off clears the AppointmentTypes error only when the
                ' summary contains the last 45 characters of the online-booking failure
                ' message. An AppointmentTypes error raised by any other rule stays in place.
                If Me.HasError("AppointmentTypes") AndAlso Me.ValidationErrorSummary.Contains(ViewModelExtentionMethods.Right(StringTable.Appointment.Templates.AppointmentSlotTemplate.ValidationErrorMessages.OnlineAppointmentFail, 45)) Then
                    ClearValidationErrors("AppointmentTypes")
                End If
            End If
            ' AppointmentTypes is raised as well, so the type list redraws after its error may
            ' have been cleared above.
            RaisePropertyChanged("PageIsDirty", "CanBeBookedOnline", "AppointmentTypes")
            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property

    ''' <summary>
    ''' Indicates the type of the Open Acccess Operation in the Clinic. Either based on the TimeSlot or based on the percentage.
    ''' </summary>
    Public ReadOnly Property IsOpenAccessOperationPercentageBased As Boolean
        Get
            ' If the Template is there then check whether any of the values are entered or not
            If m_AppointmentSlotTemplate IsNot Nothing AndAlso m_AppointmentSlotTemplate.ID > 0 Then
                ' For a saved template (ID > 0), the mode is inferred from its time slots. Any
                ' slot with a percentage above 0 means percentage based, even if other slots
                ' also hold slot counts. Otherwise, any slot with an open-access count above 0
                ' means slot based. Example: slots with percentage 20 and count 3 give True;
                ' slots with counts 3 and 0 give False. With no such values, the clinic
                ' setting decides.
                If m_AppointmentSlotTemplate.TimeSlots.Any(Function(_TS As Model.AppointmentSlotTemplateTimeSlot) _TS.PercentageOfOpenAccess.HasValue AndAlso _TS.PercentageOfOpenAccess.Value > 0) Then ' Means its Not Timeslot based openaccess operation
                    Return True
                ElseIf m_AppointmentSlotTemplate.TimeSlots.Any(Function(_TS As Model.AppointmentSlotTemplateTimeSlot) _TS.NumberOfOpenAccessSlots.HasValue AndAlso _TS.NumberOfOpenAccessSlots.Value > 0) Then ' Means its timeslot based
                    Return False
                Else
                    If Model.Clinic.Current.Configuration.IsOpenAccessOperationPercentageBased.GetValueOrDefault() Then
                        Return True ' In case of percentage based open access operation or when there are no timeslots defined then return default clinic config value
                    End If
                End If
            Else
                ' A new or unset template always follows the clinic setting, and a setting of
                ' Nothing counts as False.
                If Model.Clinic.Current.Configuration.IsOpenAccessOperationPercentageBased.GetValueOrDefault() Then
                    Return True ' In case of percentage based open access operation or when there are no timeslots defined then return default clinic config value
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Selected StartTime for a OverbookingTimeSlot
    ''' </summary>
    Public Property SelectedOverbookingStartTime As TimeSpan?
        Get
            Return m_SelectedOverbookingStartTime
        End Get
        Set(value As TimeSpan?)
            m_SelectedOverbookingStartTime = value

            ' The overbooking editor is tracked separately from the main time-slot editor, and
            ' either one makes PageIsDirty True.
            m_OverbookingTimeSlotPageDirty = True

            ' Validate the SelectedStartTime
            ValidateSelectedOverbookingStartTime()
            RaisePropertyChanged("PageIsDirty", "SelectedOverbookingStartTime")
            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the Selected EndTime for a OverbookingTimeSlot
    ''' </summary>
    Public Property SelectedOverbookingEndTime As TimeSpan?
        Get
            Return m_SelectedOverbookingEndTime
        End Get
        Set(value As TimeSpan?)
            m_SelectedOverbookingEndTime = value
            m_OverbookingTimeSlotPageDirty = True

            ' Validate the SelectedEndTime
            ValidateSelectedOverbookingEndTime()
            RaisePropertyChanged("PageIsDirty", "SelectedOverbookingEndTime")

            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the NumberOfOverbookingSlots
    ''' </summary>
    Public Property NumberOfOverBookingSlots As Integer?
        Get
            Return m_NumberOfOverbookingSlots
        End Get
        Set(value As Integer?)
            m_NumberOfOverbookingSlots = value
            m_OverbookingTimeSlotPageDirty = True

            'validate NumberOfOverbookingSlots
            ValidateNumberOfOverbookingSlots()
            RaisePropertyChanged("PageIsDirty", "NumberOfOverBookingSlots")
            ' Configuring the Validation Error Summary and the Status Message.
            Me.UpdateValidationErrorSummary()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the AuditDetailsVM
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails
        Get
            Return m_AuditDetailsVM
        End Get
        Set(value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    ''' <summary>
    ''' Locally overrides the ProjectConfiguration.IsReadOnly state.
    ''' </summary>
    Public Overrides Property PageIsReadOnly() As Boolean
        Get
            ' This screen always reports itself writable; the setter discards the value passed
            ' in. Access control for the page is exposed separately through
            ' CustomPageIsReadOnly.
            Return False
        End Get
        Set(ByVal value As Boolean)
            m_PageIsReadOnly = False
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' Gets if CustomPage is ReadOnly or ReadWrite.
    ''' </summary>
    Public ReadOnly Property CustomPageIsReadOnly() As Boolean
        Get
            ' Uses m_PageID with SecurityManager.IsReadOnly, independently of PageIsReadOnly.
            Return SecurityManager.IsReadOnly(m_PageID, False)
        End Get
    End Property

End Class
