' Exposes clinic appointment data to the view layer. Two helpers derive initials from an
' appointment name and widen a batch of appointments into a query for each family's later
' appointments. Enums name the time-slot kinds and save-template prompt options. The wrapper
' classes hold a model object and pass property reads and writes through to it, and the staff
' wrappers compare equal by ID. TemplateWeekDetails builds a one-week grid with the single row
' "Week 1" and seven columns from Monday to Sunday; each cell is the one TemplateDayInfo whose
' DayOfWeek matches the column.
Option Strict On
Option Explicit On
Option Infer Off

Imports Tormevo.Model
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Linq
Imports Tormevo.Framework.Attributes


Public Module AppointmentModule
    ''' <summary>
    ''' Only system-defined names are turned into initials. Any other name, including Nothing, is
    ''' returned unchanged, so callers must still handle a Nothing result.
    ''' </summary>
    Function GetInitialsFromAppointmentName(ByVal AppointmentName As String, IsSystemDefined As Boolean) As String
        Dim ReturnValue As String = String.Empty

        ' A system-defined name that is Nothing falls to the Else branch, so Nothing is returned
        ' rather than an empty string.
        If IsSystemDefined AndAlso AppointmentName IsNot Nothing Then
            'System defined appointment names follow FirstName Lastname and the Initial is a combination of the first letter major word of the Appointment name
            Dim AppointmentFirstAndLastName() As String = AppointmentName.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' Empty tokens are dropped, so repeated spaces between words are ignored.
            ' "Jane Doe" gives "JD"; an all-blank name gives an empty string.
            For Each firstOrLastName As String In AppointmentFirstAndLastName
                ' RemoveEmptyEntries makes sure every token holds at least one character, so index
                ' 0 always exists. The Char is appended in word order.
                ReturnValue &= firstOrLastName(0)
            Next
        Else
            ReturnValue = AppointmentName
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Appointments must be non-empty, because First throws on an empty list. The search window
    ''' begins the day after the first element's ScheduledDate, so the order of the list decides the
    ''' start. The other elements add only their FamilyID.
    ''' </summary>
    Function FindFutureFamilyAppointments(Appointments As List(Of Model.Appointment), Optional NoOfDaysInFuture As Integer = 0) As List(Of Model.Appointment)
        Dim StartDate As DateTime = Appointments.First().ScheduledDate.AddDays(1)
        Dim EndDate As DateTime
        Dim FamilyIDs As New List(Of Integer)
        ' If the first appointment falls on day D and NoOfDaysInFuture is 7, the window runs from
        ' D+1 to D+8. A value of zero or below (zero is the default) gives one year from D+1
        ' instead.
        If NoOfDaysInFuture > 0 Then
            EndDate = StartDate.AddDays(NoOfDaysInFuture)
        Else
            EndDate = StartDate.AddYears(1)
        End If
        ' Distinct makes sure each family is passed only once, even when several appointments in
        ' the batch share a FamilyID.
        FamilyIDs = Appointments.Select(Function(_A) _A.FamilyID).Distinct().ToList()
        ' The model-layer function of the same name does the actual lookup, using the computed
        ' dates and family IDs.
        Return Model.AppointmentModule.FindFutureFamilyAppointments(StartDate, EndDate, FamilyIDs)
    End Function

    ''' <summary>
    ''' StringEnumValue attaches a string label to each member. Numbering starts at 1, so the
    ''' default value 0 is not a named member.
    ''' </summary>
    Enum TimeSlotType
        <StringEnumValue("Conflicted")> Conflicted = 1
        <StringEnumValue("Overbooking")> Overbooking = 2
        <StringEnumValue("OpenAccess")> OpenAccess = 3
        <StringEnumValue("Asset")> Asset = 4
        <StringEnumValue("Available")> Available = 5
        <StringEnumValue("BlockedTime")> BlockedTime = 6

    End Enum
    ''' <summary>
    ''' Stored as a Byte, and numbering starts at 1, so 0 is not a named option.
    ''' </summary>
    Public Enum SaveTemplatePromptOption As Byte
        SelectionChange = 1
        TemplateListExpansion = 2
        ApplyDaySpecificSettings = 3
    End Enum
    ''' <summary>
    ''' Writes go straight to the wrapped model, and no property-change notification is raised for
    ''' any of them.
    ''' </summary>
    Public Class AppointmentTemplateBase
        Inherits ViewModelBase

        Private m_AppointmentTemplateBase As Model.AppointmentTemplateBase
        Private m_Clinic As ClinicVM
        Public Sub New(AppointmentTemplateBase As Model.AppointmentTemplateBase)
            m_AppointmentTemplateBase = AppointmentTemplateBase
            ' The ClinicVM is built only once, here. Replacing the model through
            ' AppointmentTemplateBaseModel does not rebuild it, so Clinic keeps wrapping the
            ' clinic of the earlier model until Clinic is set.
            m_Clinic = New ClinicVM(m_AppointmentTemplateBase.Clinic)
        End Sub

        Public Property AppointmentTemplateBaseModel As Model.AppointmentTemplateBase
            Get
                Return m_AppointmentTemplateBase
            End Get
            Set(value As Model.AppointmentTemplateBase)
                m_AppointmentTemplateBase = value
            End Set
        End Property

        Public ReadOnly Property ID() As Integer
            Get
                Return m_AppointmentTemplateBase.ID
            End Get
        End Property
        Public Property Name() As String
            Get
                Return m_AppointmentTemplateBase.Name
            End Get
            Set(ByVal value As String)
                m_AppointmentTemplateBase.Name = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return m_AppointmentTemplateBase.Description
            End Get
            Set(ByVal value As String)
                m_AppointmentTemplateBase.Description = value
            End Set
        End Property
        Public Property Clinic As ClinicVM
            Get
                Return m_Clinic
            End Get
            Set(value As ClinicVM)
                m_Clinic = value
                ' Copies the view model's underlying Clinic into the template model so the two
                ' stay aligned. The value must not be Nothing.
                m_AppointmentTemplateBase.Clinic = value.Clinic
            End Set
        End Property
        Public Property AppointmentTemplateDurationType As Model.AppointmentModule.AppointmentTemplateDurationType
            Get
                Return m_AppointmentTemplateBase.AppointmentTemplateDurationType
            End Get
            Set(ByVal value As Model.AppointmentModule.AppointmentTemplateDurationType)
                m_AppointmentTemplateBase.AppointmentTemplateDurationType = value
            End Set
        End Property
        Public Property IsEnabled As Boolean
            Get
                Return m_AppointmentTemplateBase.IsEnabled
            End Get
            Set(ByVal value As Boolean)
                m_AppointmentTemplateBase.IsEnabled = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Only Name and IsEnabled raise PropertyChanged. Changes to ID and
    ''' AppointmentTemplateDurationTypeID reach the model but are not reported to bindings.
    ''' </summary>
    Public Class AppointmentTemplateListItem
        Inherits ViewModelBase

        Private m_AppointmentTemplateListItem As Model.AppointmentTemplateListItem
        Public Sub New(TemplateListItem As Model.AppointmentTemplateListItem)
            m_AppointmentTemplateListItem = TemplateListItem
        End Sub

        Public ReadOnly Property AppointmentTemplateListItemModel As Model.AppointmentTemplateListItem
            Get
                Return m_AppointmentTemplateListItem
            End Get
        End Property
        Public Property ID() As Integer
            Get
                Return m_AppointmentTemplateListItem.ID
            End Get
            Set(ByVal value As Integer)
                m_AppointmentTemplateListItem.ID = value
            End Set
        End Property
        Public Property Name() As String
            Get
                Return m_AppointmentTemplateListItem.Name
            End Get
            Set(ByVal value As String)
                m_AppointmentTemplateListItem.Name = value
                RaisePropertyChanged("Name")
            End Set
        End Property
        Public Property AppointmentTemplateDurationTypeID() As Integer
            Get
                Return m_AppointmentTemplateListItem.AppointmentTemplateDurationTypeID
            End Get
            Set(ByVal value As Integer)
                m_AppointmentTemplateListItem.AppointmentTemplateDurationTypeID = value
            End Set
        End Property
        Public Property IsEnabled As Boolean
            Get
                Return m_AppointmentTemplateListItem.IsEnabled
            End Get
            Set(ByVal value As Boolean)
                m_AppointmentTemplateListItem.IsEnabled = value
                RaisePropertyChanged("IsEnabled")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A read-only view of a staff model. The parameterless constructor wraps a new, empty model
    ''' instead of leaving it as Nothing.
    ''' </summary>
    Public Class WICStaff
        Inherits ViewModelBase

        Private m_WICStaffModel As Model.WICStaff

        Public Sub New()
            m_WICStaffModel = New Model.WICStaff()
        End Sub
        Public Sub New(Staff As Model.WICStaff)
            m_WICStaffModel = Staff
        End Sub
        Public ReadOnly Property WICStaffModel As Tormevo.Model.WICStaff
            Get
                Return m_WICStaffModel
            End Get
        End Property

        Public ReadOnly Property ID() As Integer
            Get
                Return m_WICStaffModel.ID
            End Get
        End Property

        Public ReadOnly Property FirstName() As String
            Get
                Return m_WICStaffModel.FirstName
            End Get
        End Property

        Public ReadOnly Property LastName() As String
            Get
                Return m_WICStaffModel.LastName
            End Get
        End Property

        Public ReadOnly Property FullName() As String
            Get
                Return m_WICStaffModel.Name
            End Get
        End Property
        Public ReadOnly Property IsActive() As Boolean
            Get
                Return m_WICStaffModel.IsActive
            End Get
        End Property

        ''' <summary>
        ''' Two wrappers around different model instances count as equal if their IDs match.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' If parameter is null return false.
            If (obj Is Nothing) OrElse (Not TypeOf obj Is WICStaff) Then
                Return False
            End If

            Dim vm As WICStaff = DirectCast(obj, WICStaff)

            Return vm.ID = ID

        End Function


    End Class

    Public Class GenericStaffRole
        Inherits ViewModelBase
        Private m_GenericStaffRoleModel As Model.GenericStaffRole

        ''' <summary>
        ''' Leaves the model as Nothing. ID then reads 0, but Name and IsActive need a model to be
        ''' set first.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(ObjGenericStaffRole As Model.GenericStaffRole)
            m_GenericStaffRoleModel = ObjGenericStaffRole
        End Sub

        ''' <summary>Another row over the same role model.</summary>
        Public Sub New(ObjGenericStaffRole As GenericStaffRole)
            m_GenericStaffRoleModel = ObjGenericStaffRole.GenericStaffRoleModel
        End Sub

        Public Property GenericStaffRoleModel As Model.GenericStaffRole
            Get
                Return m_GenericStaffRoleModel
            End Get
            Set(value As Model.GenericStaffRole)
                m_GenericStaffRoleModel = value
            End Set
        End Property

        Public ReadOnly Property ID As Integer
            Get
                ' When there is no model, the getter ends without a Return, so it yields the
                ' Integer default of 0.
                If m_GenericStaffRoleModel IsNot Nothing Then
                    Return m_GenericStaffRoleModel.ID
                End If
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                ' A positive SequenceNumber is appended to tell apart roles of the same kind. For
                ' example, AppRole.Name "Nurse" with SequenceNumber 2 gives "Nurse 2", and
                ' SequenceNumber 0 gives "Nurse".
                If m_GenericStaffRoleModel.SequenceNumber > 0 Then
                    Return m_GenericStaffRoleModel.AppRole.Name & " " & m_GenericStaffRoleModel.SequenceNumber
                Else
                    Return m_GenericStaffRoleModel.AppRole.Name
                End If

            End Get
        End Property
        Public ReadOnly Property IsActive As Boolean
            Get
                Return m_GenericStaffRoleModel.IsActive
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            ' If parameter is null return false.
            If (obj Is Nothing) OrElse (Not TypeOf obj Is GenericStaffRole) Then
                Return False
            End If

            Dim vm As GenericStaffRole = DirectCast(obj, GenericStaffRole)

            Return vm.ID = ID

        End Function

        ''' <summary>
        ''' The hash is taken from ID, the same value Equals compares, so equal roles hash alike in
        ''' sets and dictionaries.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return ID.GetHashCode()
        End Function
    End Class

    ''' <summary>
    ''' Holds either a staff model or a generic role model. ID, FullName and IsActive are copied
    ''' into fields when the object is built, so later changes to the model are not seen until a
    ''' model setter runs again.
    ''' </summary>
    Public Class WICStaffOrGenericStaff
        Inherits ViewModelBase

        Private m_WICStaffModel As Model.WICStaff
        Private m_GenericStaffRoleModel As Model.GenericStaffRole
        Private m_ID As Integer
        Private m_FullName As String
        Private m_IsActive As Boolean

        Public Sub New(Staff As Model.WICStaff)
            m_WICStaffModel = Staff
            m_ID = m_WICStaffModel.ID
            m_FullName = m_WICStaffModel.Name
            m_IsActive = m_WICStaffModel.IsActive
        End Sub

        Public Sub New(ObjGenericStaffRole As Model.GenericStaffRole)
            m_GenericStaffRoleModel = ObjGenericStaffRole
            m_ID = m_GenericStaffRoleModel.ID
            ' Uses the same naming rule as GenericStaffRole.Name, so a role displays the same way
            ' in both wrappers.
            If m_GenericStaffRoleModel.SequenceNumber > 0 Then
                m_FullName = m_GenericStaffRoleModel.AppRole.Name & " " & m_GenericStaffRoleModel.SequenceNumber
            Else
                m_FullName = m_GenericStaffRoleModel.AppRole.Name
            End If
            m_IsActive = m_GenericStaffRoleModel.IsActive
        End Sub
        Public Property WICStaffModel As Tormevo.Model.WICStaff
            Get
                Return m_WICStaffModel
            End Get
            Set(value As Tormevo.Model.WICStaff)
                ' Setting a model refreshes ID and FullName but not IsActive. Setting Nothing
                ' keeps the previously cached values, and the other model field is left as it was.
                m_WICStaffModel = value
                If value IsNot Nothing Then
                    m_ID = m_WICStaffModel.ID
                    m_FullName = m_WICStaffModel.Name

                End If
            End Set
        End Property
        Public Property GenericStaffRoleModel As Tormevo.Model.GenericStaffRole
            Get
                Return m_GenericStaffRoleModel
            End Get
            Set(value As Tormevo.Model.GenericStaffRole)
                m_GenericStaffRoleModel = value
                If value IsNot Nothing Then
                    m_ID = m_GenericStaffRoleModel.ID
                    If m_GenericStaffRoleModel.SequenceNumber > 0 Then
                        m_FullName = m_GenericStaffRoleModel.AppRole.Name & " " & m_GenericStaffRoleModel.SequenceNumber
                    Else
                        m_FullName = m_GenericStaffRoleModel.AppRole.Name
                    End If

                End If
            End Set
        End Property
        Public ReadOnly Property ID() As Integer
            Get
                Return m_ID
            End Get
        End Property

        Public ReadOnly Property FullName() As String
            Get
                Return m_FullName
            End Get
        End Property
        Public ReadOnly Property IsActive() As Boolean
            Get
                Return m_IsActive
            End Get
        End Property
        ''' <summary>
        ''' Used to identify the object passed as Staff
        ''' </summary>
        Public ReadOnly Property IsWICStaff() As Boolean
            Get
                ' True only when the staff model is set and the role model is not. If both models
                ' have been assigned through the setters, this reads False.
                Return (m_WICStaffModel IsNot Nothing AndAlso m_GenericStaffRoleModel Is Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Only the cached ID is compared, so a staff entry and a generic role entry with the same
        ''' numeric ID count as equal.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            ' If parameter is null return false.
            If (obj Is Nothing) OrElse (Not TypeOf obj Is WICStaffOrGenericStaff) Then
                Return False
            End If

            Dim vm As WICStaffOrGenericStaff = DirectCast(obj, WICStaffOrGenericStaff)

            Return vm.ID = ID

        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ID.GetHashCode()
        End Function
    End Class


    Public Class DayHeader
        Public Property DayOfWeek As DayOfWeek

        Public ReadOnly Property Name() As String
            Get
                ' Gives the enum member name, so Monday yields "Monday".
                Return DayOfWeek.ToString()
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The base class asks for row headers, column headers and cells through the overrides below.
    ''' This type provides one week row across seven day columns.
    ''' </summary>
    Public Class TemplateWeekDetails
        Inherits MatrixGridBase(Of String, DayHeader)

        Private m_Days As ObservableCollection(Of DayHeader) 'Monday to Sunday
        Private m_Weeks As ObservableCollection(Of String)
        Private m_TimeSlots As New ObservableCollection(Of TemplateDayInfo)


        ''' <summary>
        ''' The grid uses a Monday-first order. In the DayOfWeek enum itself, Sunday is 0, so the
        ''' enum's numeric order is not used for the columns.
        ''' </summary>
        Private m_DayHeaders() As DayHeader = _
        {
            New DayHeader() With {.DayOfWeek = DayOfWeek.Monday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Tuesday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Wednesday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Thursday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Friday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Saturday},
            New DayHeader() With {.DayOfWeek = DayOfWeek.Sunday}
        }

        Public Sub New(DayTimeSlots As ObservableCollection(Of TemplateDayInfo))
            ' The array is copied into a new collection, but the DayHeader objects in it are the
            ' same ones held in m_DayHeaders.
            m_Days = New ObservableCollection(Of DayHeader)(m_DayHeaders.ToList())

            m_Weeks = New ObservableCollection(Of String)
            m_Weeks.Add("Week 1")
            ' Replaces the empty collection created in the field's declaration. The caller's
            ' collection is used directly, so changes the caller makes to it show up in this grid.
            m_TimeSlots = DayTimeSlots
        End Sub

        Public Property TimeSlots As ObservableCollection(Of TemplateDayInfo)
            Get
                Return m_TimeSlots
            End Get
            Set(value As ObservableCollection(Of TemplateDayInfo))
                m_TimeSlots = value
            End Set
        End Property

        Public ReadOnly Property Days() As ObservableCollection(Of DayHeader)
            Get
                Return m_Days
            End Get
        End Property

        Public ReadOnly Property Week() As ObservableCollection(Of String)
            Get
                Return m_Weeks
            End Get
        End Property

        Protected Overrides Function GetCellValue(rowHeaderValue As String, columnHeaderValue As DayHeader) As Object
            ' rowHeaderValue is ignored because there is only one week row. Single throws unless
            ' exactly one TemplateDayInfo matches the column's day, so TimeSlots must hold one
            ' entry per day shown.
            Return m_TimeSlots.Where(Function(_Cell) _Cell.DayOfWeek = columnHeaderValue.DayOfWeek).Single()
        End Function

        ''' <summary>
        ''' Returns the live collection, so the base class sees the same seven headers that Days
        ''' exposes.
        ''' </summary>
        Protected Overrides Function GetColumnHeaderValues() As ObservableCollection(Of DayHeader)
            Return m_Days
        End Function

        ''' <summary>
        ''' Returns the live one-element week collection, which is also exposed as Week.
        ''' </summary>
        Protected Overrides Function GetRowHeaderValues() As ObservableCollection(Of String)
            Return m_Weeks
        End Function
    End Class

End Module
