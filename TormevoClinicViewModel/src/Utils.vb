' Wraps scheduling model records in view-model items for lists and grids.
' MasterCalendarSlotListItem turns a slot and its staff member or staff role into display text,
' and compares items by ID. EditableMasterCalendarSlotTime tracks the open-access and blocked
' flags of a time slot, raising IsUpdated on each flag transition; each setter clears the other
' flag, so the two are not left set together through the setters. ImportTemplateItems and
' MultiSelectAppointmentType are selectable rows that notify listeners when selection changes.
' MappingAppoitmentTypeItems switches its visibility flags between picking an existing
' user-defined appointment type and adding a new one.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class MasterCalendarSlotListItem

#Region " Member Variables "

    ''' <summary>
    ''' Source slot. Assigning it through the MasterCalendarSlot property re-runs Initialize, so ID
    ''' and DisplayValue always follow the current slot.
    ''' </summary>
    Private m_MasterCalendarSlot As MasterCalendarSlot
    Private m_DisplayValue As String
    Private m_ID As Integer

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Slot must not be Nothing, because Initialize dereferences it at once.
    ''' </summary>
    Public Sub New(Slot As MasterCalendarSlot)
        m_MasterCalendarSlot = Slot

        Initialize()

    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property DisplayValue() As String
        Get
            Return m_DisplayValue
        End Get
    End Property

    Public Property MasterCalendarSlot() As MasterCalendarSlot
        Get
            Return m_MasterCalendarSlot
        End Get
        Set(value As MasterCalendarSlot)
            m_MasterCalendarSlot = value
            Initialize()
        End Set
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_ID
        End Get
    End Property

#End Region

#Region " Private and Internal methods "

    ''' <summary>
    ''' The text is built in a fixed order: time range first, then the overbooking suffix, then an
    ''' optional name prefix. A staff member with an ID above 0 wins over a generic role, and no
    ''' prefix is added if neither ID is above 0. For example, an overbooking slot from 09:00 to
    ''' 09:30 with staff "Nurse" reads "Nurse - 09:00 AM to 09:30 AM (Overbooking Slot)".
    ''' </summary>
    Private Sub Initialize()

        m_ID = m_MasterCalendarSlot.ID
        ' Each time goes through ToString and DateTime.Parse before formatting. "hh" is a
        ' zero-padded 12-hour hour and "tt" is the AM/PM designator, so 13:05 shows as "01:05 PM"
        ' under an English culture.
        m_DisplayValue = Format(DateTime.Parse(m_MasterCalendarSlot.StartTime.ToString()), "hh:mm tt") & " to " & Format(DateTime.Parse(m_MasterCalendarSlot.EndTime.ToString()), "hh:mm tt")
        If m_MasterCalendarSlot.IsOverbooking Then
            m_DisplayValue += " (Overbooking Slot)"
        End If
        If m_MasterCalendarSlot.WICStaffID.HasValue AndAlso m_MasterCalendarSlot.WICStaffID.Value > 0 Then
            m_DisplayValue = m_MasterCalendarSlot.WICStaff.Name & " - " & m_DisplayValue
        ElseIf m_MasterCalendarSlot.GenericStaffRoleID.HasValue AndAlso m_MasterCalendarSlot.GenericStaffRoleID.Value > 0 Then
            m_DisplayValue = m_MasterCalendarSlot.GenericStaffRole.Name & " - " & m_DisplayValue
        End If

    End Sub

#End Region

#Region " Overloaded operators "

    ''' <summary>
    ''' Equality uses only ID, so two items wrapping different slot objects with the same ID are
    ''' equal whatever their display text. This lets a list select or find an item built from a
    ''' fresh slot instance.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean

        If obj Is Nothing OrElse Not TypeOf obj Is MasterCalendarSlotListItem Then
            Return False
        End If

        Return CType(obj, MasterCalendarSlotListItem).ID = Me.ID

    End Function

    ''' <summary>
    ''' Matches Equals by hashing only ID. Reassigning MasterCalendarSlot recomputes ID, so an item
    ''' already stored in a hashed collection would then hash differently.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer

        Return ID.GetHashCode()

    End Function

#End Region

End Class

Public Class EditableMasterCalendarSlotTime
    Inherits ViewModelBase

    Public Event IsUpdated(Action As MasterCalendarSlotUpdateAction, TimeValue As Model.TimeSlot)

    Private m_TimeValue As Model.TimeSlot

    Private m_TimeDisplay As String
    Private m_IsOpenAccess As Boolean
    Private m_IsBlocked As Boolean

    ''' <summary>
    ''' The flags are set straight into the fields, so the starting state raises no IsUpdated or
    ''' PropertyChanged. This path is also not guarded against both flags being true.
    ''' </summary>
    Public Sub New(TimeSlotValue As Model.TimeSlot, IsOpenAccessSlot As Boolean, IsBlockedSlot As Boolean)
        m_TimeValue = TimeSlotValue

        m_TimeDisplay = Format(DateTime.Parse(m_TimeValue.StartTime.ToString()), "hh:mm tt") & " to " & Format(DateTime.Parse(m_TimeValue.EndTime.ToString()), "hh:mm tt")

        m_IsOpenAccess = IsOpenAccessSlot
        m_IsBlocked = IsBlockedSlot
    End Sub

    Public ReadOnly Property TimeDisplay() As String
        Get
            Return m_TimeDisplay
        End Get
    End Property

    Public Property IsOpenAccess() As Boolean
        Get
            Return m_IsOpenAccess
        End Get
        Set(value As Boolean)

            ' Only real transitions raise IsUpdated. Setting the current value again raises
            ' nothing but PropertyChanged.
            Dim IsOpenAccessSlotCreated As Boolean = (Not m_IsOpenAccess AndAlso value)
            Dim IsOpenAccessSlotRemoved As Boolean = (m_IsOpenAccess AndAlso Not value)

            ' The field is stored before any events fire, so handlers read the new value. For
            ' example, setting IsOpenAccess to True on a blocked slot raises OpenAccessSlot, then
            ' UnBlocked and PropertyChanged("IsBlocked") from the nested setter, then
            ' PropertyChanged("IsOpenAccess").
            m_IsOpenAccess = value

            If IsOpenAccessSlotCreated Then
                RaiseEvent IsUpdated(MasterCalendarSlotUpdateAction.OpenAccessSlot, m_TimeValue)

                If m_IsBlocked Then
                    ' Blocked and Open Access Slots are mutually exclusive.
                    Me.IsBlocked = False
                End If

            ElseIf IsOpenAccessSlotRemoved Then
                RaiseEvent IsUpdated(MasterCalendarSlotUpdateAction.NormalSlot, m_TimeValue)
            End If

            RaisePropertyChanged("IsOpenAccess")

        End Set
    End Property

    Public Property IsBlocked() As Boolean
        Get
            Return m_IsBlocked
        End Get
        Set(value As Boolean)
            Dim IsBlockedSlotCreated As Boolean = (Not m_IsBlocked AndAlso value)
            Dim IsBlockedSlotRemoved As Boolean = (m_IsBlocked AndAlso Not value)

            ' Stored first for the same reason. When the slot was open-access, the nested
            ' IsOpenAccess = False call raises Blocked first and then NormalSlot; that call is a
            ' removal, so it does not recurse back here.
            m_IsBlocked = value

            If IsBlockedSlotCreated Then
                RaiseEvent IsUpdated(MasterCalendarSlotUpdateAction.Blocked, m_TimeValue)

                If m_IsOpenAccess Then
                    ' Open Access and Blocked Slots are mutually exclusive.
                    Me.IsOpenAccess = False
                End If

            ElseIf IsBlockedSlotRemoved Then
                RaiseEvent IsUpdated(MasterCalendarSlotUpdateAction.UnBlocked, m_TimeValue)
            End If

            RaisePropertyChanged("IsBlocked")

        End Set
    End Property

End Class

Public Class ImportTemplateItems
    Inherits ViewModelBase
    ''' <summary>
    ''' Selection state for an import list row. Its setter is the only member that raises
    ''' SelectionChanged.
    ''' </summary>
    Private m_Selected As Boolean
    Private m_AppointmentTemplateListItem As AppointmentModule.AppointmentTemplateListItem
    Private m_TemplateType As String
    Private m_IsNEClassTemplate As Boolean
    Public Event SelectionChanged()


    Public Property IsNEClassTemplate As Boolean
        Get
            Return m_IsNEClassTemplate
        End Get
        Set(value As Boolean)
            m_IsNEClassTemplate = value
        End Set
    End Property

    Public Property Selected As Boolean
        Get
            Return m_Selected
        End Get
        Set(value As Boolean)
            ' Both notifications fire on every assignment, even when the value does not change.
            m_Selected = value
            RaisePropertyChanged("Selected")
            RaiseEvent SelectionChanged()
        End Set
    End Property

    Public ReadOnly Property AppointmentTemplateListItem As AppointmentModule.AppointmentTemplateListItem
        Get
            Return m_AppointmentTemplateListItem
        End Get
    End Property

    Public Property TemplateType As String
        Get
            Return m_TemplateType
        End Get
        Set(value As String)
            m_TemplateType = value
        End Set
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_AppointmentTemplateListItem.ID
        End Get
    End Property

    Public ReadOnly Property TemplateName() As String
        Get
            Return m_AppointmentTemplateListItem.Name
        End Get
    End Property

    ''' <summary>
    ''' Returns the enum name only for Session or Shift; any other duration type ID yields an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property DurationType As String
        Get
            Dim TemplateDuration As String = String.Empty
            If m_AppointmentTemplateListItem.AppointmentTemplateDurationTypeID = Model.AppointmentModule.AppointmentTemplateDurationType.Session Then
                TemplateDuration = Model.AppointmentModule.AppointmentTemplateDurationType.Session.ToString()
            ElseIf m_AppointmentTemplateListItem.AppointmentTemplateDurationTypeID = Model.AppointmentModule.AppointmentTemplateDurationType.Shift Then
                TemplateDuration = Model.AppointmentModule.AppointmentTemplateDurationType.Shift.ToString()
            End If
            Return TemplateDuration
        End Get
    End Property

    ''' <summary>
    ''' IsNEClassTemplate is derived only here, through a case-sensitive match against the NEClass
    ''' string value. A later TemplateType assignment does not update it, and a Nothing
    ''' TypeOfTemplate throws on Equals.
    ''' </summary>
    Public Sub New(AppointmentTemplateList As AppointmentModule.AppointmentTemplateListItem, TypeOfTemplate As String)
        m_AppointmentTemplateListItem = AppointmentTemplateList
        m_TemplateType = TypeOfTemplate
        If (m_TemplateType.Equals(Model.AppointmentModule.TemplateType.NEClass.StringValue())) Then
            m_IsNEClassTemplate = True
        End If
    End Sub

End Class

Public Class MappingAppoitmentTypeItems
    Inherits ViewModelBase

    Public Event UserDefinedAppointmentTypeChanged(SelectedMappingAppointmentType As MappingAppoitmentTypeItems, IsAddingNew As Boolean)
    Public Event UserDefinedAppointmentTypeDeleteChanged(SelectedMappingAppointmentType As MappingAppoitmentTypeItems, IsAddingNew As Boolean)
    ''' <summary>
    ''' Candidate types for the target clinic, holding only the non-system-defined ones from the
    ''' constructor's query.
    ''' </summary>
    Private m_UserDefinedAppointmentTypeList As List(Of Model.AppointmentType)
    Private m_SelectedUserDefinedAppointmentTypeList As Model.AppointmentType
    Private m_AppointmentTypeModel As Model.AppointmentType
    Private m_AddAppointmentTypeVisible As Boolean
    Private m_AppointmentTypeNameVisible As Boolean
    Private m_ComboboxAppointmentTypeVisible As Boolean

    Public Property UserDefinedAppointmentTypeList() As List(Of Model.AppointmentType)
        Get
            Return m_UserDefinedAppointmentTypeList
        End Get
        Set(value As List(Of Model.AppointmentType))
            m_UserDefinedAppointmentTypeList = value
            RaisePropertyChanged("UserDefinedAppointmentTypeList")
        End Set
    End Property

    Public Property SelectedUserDefinedAppointmentTypeList() As Model.AppointmentType
        Get
            Return m_SelectedUserDefinedAppointmentTypeList
        End Get
        Set(value As Model.AppointmentType)
            ' Picking an existing type hides the add button, keeps the combo box shown, and
            ' reports the change with IsAddingNew = False. The fields are set directly, so all
            ' three names are raised together after the event.
            m_SelectedUserDefinedAppointmentTypeList = value
            m_AddAppointmentTypeVisible = False
            m_ComboboxAppointmentTypeVisible = True
            RaiseEvent UserDefinedAppointmentTypeChanged(Me, False)
            RaisePropertyChanged("SelectedUserDefinedAppointmentTypeList", "AddAppointmentTypeVisible", "ComboboxAppointmentTypeVisible")
        End Set
    End Property

    Public Property AppointmentTypeModel() As Model.AppointmentType
        Get
            Return m_AppointmentTypeModel
        End Get
        Set(value As Model.AppointmentType)
            m_AppointmentTypeModel = value
            RaisePropertyChanged("AppointmentTypeModel")
        End Set
    End Property

    Public Property AddAppointmentTypeVisible() As Boolean
        Get
            Return m_AddAppointmentTypeVisible
        End Get
        Set(value As Boolean)
            m_AddAppointmentTypeVisible = value
            RaisePropertyChanged("AddAppointmentTypeVisible")
        End Set
    End Property


    Public Property AppointmentTypeNameVisible() As Boolean
        Get
            Return m_AppointmentTypeNameVisible
        End Get
        Set(value As Boolean)
            m_AppointmentTypeNameVisible = value
            RaisePropertyChanged("AppointmentTypeNameVisible")
        End Set
    End Property


    Public Property ComboboxAppointmentTypeVisible() As Boolean
        Get
            Return m_ComboboxAppointmentTypeVisible
        End Get
        Set(value As Boolean)
            m_ComboboxAppointmentTypeVisible = value
            RaisePropertyChanged("ComboboxAppointmentTypeVisible")
        End Set
    End Property

    ''' <summary>
    ''' Loads every appointment type for ToClinicID and keeps those whose IsSystemDefined is False.
    ''' AppointmentTypes is stored as the model being mapped. The property setters already raise
    ''' notifications, so the final call repeats them.
    ''' </summary>
    Public Sub New(AppointmentTypes As Model.AppointmentType, ToClinicID As Integer)

        m_AppointmentTypeModel = AppointmentTypes
        Dim AllAppointmentTypes As List(Of Model.AppointmentType) = Model.AppointmentModule.GetAllAppointmentTypes(ToClinicID)

        UserDefinedAppointmentTypeList = (From _item As Model.AppointmentType In AllAppointmentTypes
                                         Where _item.IsSystemDefined = False).ToList()

        AddAppointmentTypeVisible = True
        ComboboxAppointmentTypeVisible = True
        RaisePropertyChanged("UserDefinedAppointmentTypeList", "AddAppointmentTypeVisible", "ComboboxAppointmentTypeVisible")
    End Sub

    Public ReadOnly Property AddAppointmentTypeCommand() As System.Windows.Input.ICommand
        Get
            ' Each read creates a new RelayCommand, so bindings do not share one command instance.
            Return New RelayCommand(AddressOf OnAddAppointmentType)
        End Get
    End Property

    ''' <summary>
    ''' Switches the row into add-new mode. The name entry replaces the combo box, and listeners get
    ''' IsAddingNew = True.
    ''' </summary>
    Private Sub OnAddAppointmentType(param As Object)
        AddAppointmentTypeVisible = False
        AppointmentTypeNameVisible = True
        ComboboxAppointmentTypeVisible = False
        RaiseEvent UserDefinedAppointmentTypeChanged(Me, True)
        RaisePropertyChanged("AddAppointmentTypeVisible", "AppointmentTypeNameVisible", "ComboboxAppointmentTypeVisible")
    End Sub

    Public ReadOnly Property DeleteAppointmentTypeCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteAppointmentType)
        End Get
    End Property

    ''' <summary>
    ''' Returns the row to pick-existing mode. The selection is cleared through the field, so
    ''' UserDefinedAppointmentTypeChanged does not fire; only the delete event is raised, with True.
    ''' </summary>
    Private Sub OnDeleteAppointmentType(param As Object)
        AddAppointmentTypeVisible = True
        AppointmentTypeNameVisible = False
        ComboboxAppointmentTypeVisible = True
        m_SelectedUserDefinedAppointmentTypeList = Nothing
        RaiseEvent UserDefinedAppointmentTypeDeleteChanged(Me, True)
        RaisePropertyChanged("AddAppointmentTypeVisible", "SelectedUserDefinedAppointmentTypeList", "AppointmentTypeNameVisible", "ComboboxAppointmentTypeVisible")
    End Sub
End Class

Public Class MultiSelectAppointmentType
    Inherits AppointmentType

    Public Event AppointmentTypeSelectionChanged(IsAdded As Boolean)

    ''' <summary>
    ''' Starts False from the constructor. The IsSelected setter and InternalSelectionOrUnSelection
    ''' are the only code that changes it.
    ''' </summary>
    Private m_IsSelected As Boolean

    Public Sub New(AppointmentTypeModel As Model.AppointmentType)
        MyBase.New(AppointmentTypeModel)
        m_IsSelected = False
    End Sub

    Public Property IsSelected() As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            ' The event fires on every assignment, before PropertyChanged, and passes the new
            ' value as IsAdded.
            m_IsSelected = value
            RaiseEvent AppointmentTypeSelectionChanged(value)
            RaisePropertyChanged("IsSelected")
        End Set
    End Property

    ''' <summary>
    ''' Updates the check state and the UI without raising AppointmentTypeSelectionChanged. Code
    ''' that handles that event can therefore sync other rows without setting off their handlers
    ''' again.
    ''' </summary>
    Public Sub InternalSelectionOrUnSelection(Selection As Boolean)
        m_IsSelected = Selection
        RaisePropertyChanged("IsSelected")
    End Sub

    ''' <summary>The appointment type this row wraps; another list builds its own rows from it.</summary>
    Public ReadOnly Property AppointmentTypeItem As Model.AppointmentType
        Get
            Return AppointmentTypeModel
        End Get
    End Property
End Class
