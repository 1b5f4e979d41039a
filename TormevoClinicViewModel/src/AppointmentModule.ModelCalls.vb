''' <summary>
''' The scheduling screens' calls into the model's appointment data, and the nutrition education
''' and appointment-type names they compare with.
''' </summary>
Partial Public Module AppointmentModule

    ''' <summary>How a nutrition education topic can be delivered (MethodID; the name as StringValue).</summary>
    Public Enum NutritionEducationMethod
        ''' <summary>
        ''' The enum numbering starts at 1, so a MethodID of 0 matches no member. Each member's
        ''' StringEnumValue is the same as its own name.
        ''' </summary>
        <Tormevo.Framework.Attributes.StringEnumValue("Class")> [Class] = 1
        <Tormevo.Framework.Attributes.StringEnumValue("Online")> Online = 2
    End Enum

    ''' <summary>Appointment types every clinic has; StringValue is the type's name.</summary>
    Public Enum SystemDefiniedAppointmentType
        ''' <summary>
        ''' Only one system-defined type is listed. Its value is 1, and its StringValue is the full
        ''' type name, not the member name.
        ''' </summary>
        <Tormevo.Framework.Attributes.StringEnumValue("Nutrition Education Individual")> NutritionEducationIndividual = 1
    End Enum

    ''' <summary>
    ''' The base criteria go to the model module's matching overload unchanged. If an argument is
    ''' typed as ScheduledAppointmentSearchCriteria, VB picks the overload below instead.
    ''' </summary>
    Public Function ScheduledAppointmentSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.Appointment)
        Return Model.AppointmentModule.ScheduledAppointmentSearch(Criteria)
    End Function

    Public Function ScheduledAppointmentSearch(Criteria As Model.ScheduledAppointmentSearchCriteria) As List(Of Model.Appointment)
        ' Only ClinicID, StartDate and EndDate are copied into a new base criteria object. Any
        ' other setting on Criteria is not passed on, so the result matches the first overload
        ' with those three values. Criteria must not be Nothing, because its properties are read
        ' here.
        Return Model.AppointmentModule.ScheduledAppointmentSearch(New Model.AppointmentSearchCriteriaBase With {.ClinicID = Criteria.ClinicID, .StartDate = Criteria.StartDate, .EndDate = Criteria.EndDate})
    End Function

    Public Function ScheduledNutritionEducationClassSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.NutritionEducationClass)
        Return Model.AppointmentModule.ScheduledNutritionEducationClassSearch(Criteria)
    End Function

    Public Function ScheduledStaffEventSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.StaffEvent)
        Return Model.AppointmentModule.ScheduledStaffEventSearch(Criteria)
    End Function

    Public Function GetPastAppointments(Criteria As Model.PastAppointmentSearchCriteria) As List(Of Model.Appointment)
        Return Model.AppointmentModule.GetPastAppointments(Criteria)
    End Function

    Public Function GetPastNutritionEducationClasses(Criteria As Model.PastNutritionEducationClassSearchCriteria) As List(Of Model.NutritionEducationClass)
        Return Model.AppointmentModule.GetPastNutritionEducationClasses(Criteria)
    End Function

    ''' <summary>
    ''' Nothing comes back to the caller. The IDs, the cancel reason and the slot flag are all
    ''' handed to the model as they are, so every appointment in the list gets the same reason and
    ''' the same slot handling.
    ''' </summary>
    Public Sub CancelAppointment(AppointmentIDs As List(Of Integer), AppointmentCancelReasonID As Integer, MarkCalendarSlotsAsAvailable As Boolean)
        Model.AppointmentModule.CancelAppointment(AppointmentIDs, AppointmentCancelReasonID, MarkCalendarSlotsAsAvailable)
    End Sub

    ''' <summary>
    ''' Unlike CancelAppointment, this returns the model's Boolean result, so callers can check
    ''' whether cancelling the staff events succeeded.
    ''' </summary>
    Public Function CancelStaffEvents(StaffEventIDs As List(Of Integer)) As Boolean
        Return Model.AppointmentModule.CancelStaffEvents(StaffEventIDs)
    End Function

    Public Function GetAllAssetsByLocationID(LocationID As Integer, Context As Model.LocationContext) As List(Of Model.Asset)
        Return Model.AppointmentModule.GetAllAssetsByLocationID(LocationID, Context)
    End Function

    ''' <summary>
    ''' The declared result is only Model.ModelBase. The caller picks Type and must cast the result
    ''' to the audit class that fits that template type.
    ''' </summary>
    Public Function GetTemplateAuditDetails(TemplateID As Integer, Type As Model.AppointmentModule.TemplateType) As Model.ModelBase
        Return Model.AppointmentModule.GetTemplateAuditDetails(TemplateID, Type)
    End Function

    Public Function GetClinicHoursTemplateByID(ID As Integer) As Model.ClinicHoursTemplate
        Return Model.AppointmentModule.GetClinicHoursTemplateByID(ID)
    End Function

    Public Function GetAppointmentByID(ID As Integer) As Model.Appointment
        Return Model.AppointmentModule.GetAppointmentByID(ID)
    End Function

    ''' <summary>
    ''' The same dictionary instance is handed to the model. Any entries the model call writes into
    ''' it can be seen by the caller after this returns, alongside the returned list.
    ''' </summary>
    Public Function FindFutureDuplicateAppointments(StartDate As Date, EndDate As Date, FamilyID As Integer, DuplicateClientAppointments As Dictionary(Of Integer, List(Of String))) As List(Of Model.Appointment)
        Return Model.AppointmentModule.FindFutureDuplicateAppointments(StartDate, EndDate, FamilyID, DuplicateClientAppointments)
    End Function

    ''' <summary>The clinic's appointment types, wrapped for the screens.</summary>
    Public Function GetAllAppointmentTypes(ClinicID As Integer) As List(Of AppointmentType)
        ' Every other lookup in this module calls Model.AppointmentModule directly. This one goes
        ' through AppointmentType.GetByClinic instead.
        Return AppointmentType.GetByClinic(ClinicID)
    End Function

    Partial Public Class WICStaff

        ''' <summary>
        ''' This reads the same model value as FullName in the other part of this class. The model
        ''' must not be Nothing.
        ''' </summary>
        Public ReadOnly Property Name As String
            Get
                Return m_WICStaffModel.Name
            End Get
        End Property

        ''' <summary>The staff member's person record; loaded by the screens that show the full name.</summary>
        Public Property Person As Model.Person
            Get
                Return m_WICStaffModel.Person
            End Get
            Set(value As Model.Person)
                ' The value is written straight to the model and no PropertyChanged is raised, so
                ' views bound to Person are not told about the change.
                m_WICStaffModel.Person = value
            End Set
        End Property

    End Class

    Partial Public Class GenericStaffRole

        ''' <summary>
        ''' AppRole and AppRoleID read through the model with no null check. They throw after the
        ''' parameterless constructor, where ID would return 0.
        ''' </summary>
        Public ReadOnly Property AppRole As Model.AppRole
            Get
                Return m_GenericStaffRoleModel.AppRole
            End Get
        End Property

        Public ReadOnly Property AppRoleID As Integer
            Get
                ' The ID comes from the role's AppRole, not from the generic role record, so it
                ' can differ from this wrapper's ID property.
                Return m_GenericStaffRoleModel.AppRole.ID
            End Get
        End Property

        Public ReadOnly Property SequenceNumber As Integer
            Get
                ' Name appends this number only when it is above zero. Zero or a negative value
                ' leaves the plain role name.
                Return m_GenericStaffRoleModel.SequenceNumber
            End Get
        End Property

    End Class

    Public Function DefaultStaffEventSearch(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.StaffEvent)
        Return Model.AppointmentModule.DefaultStaffEventSearch(Criteria)
    End Function

    Public Function NutritionEducationClassSearchWithApp(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.NutritionEducationClass)
        Return Model.AppointmentModule.NutritionEducationClassSearchWithApp(Criteria)
    End Function

    ''' <summary>
    ''' The count comes entirely from the model call for the given individual. Nothing is computed
    ''' or adjusted here.
    ''' </summary>
    Public Function GetDaysRemaining(Individual As Model.Individual) As Integer
        Return Model.AppointmentModule.GetDaysRemaining(Individual)
    End Function

    ''' <summary>
    ''' Holidays are fetched per level: clinic here, then local agency and state below. Each call
    ''' takes that level's own ID, and callers that need every holiday affecting a clinic must make
    ''' all three calls.
    ''' </summary>
    Public Function GetAllClinicHolidays(ClinicID As Integer) As List(Of Model.Holiday)
        Return Model.AppointmentModule.GetAllClinicHolidays(ClinicID)
    End Function

    Public Function GetAllLocalAgencyHolidays(LocalAgencyID As Integer) As List(Of Model.Holiday)
        Return Model.AppointmentModule.GetAllLocalAgencyHolidays(LocalAgencyID)
    End Function

    Public Function GetAllStateHolidays(StateAgencyID As Integer) As List(Of Model.Holiday)
        Return Model.AppointmentModule.GetAllStateHolidays(StateAgencyID)
    End Function

    ''' <summary>
    ''' Like SearchAppointmentsForAvailability, this returns calendar days rather than appointments.
    ''' Each entry is a Model.MasterCalendarDay.
    ''' </summary>
    Public Function GetDefaultAppointmentData(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.MasterCalendarDay)
        Return Model.AppointmentModule.GetDefaultAppointmentData(Criteria)
    End Function

    Public Function StaffEventSearchWithAppointments(Criteria As Model.AppointmentSearchCriteriaBase) As List(Of Model.StaffEvent)
        Return Model.AppointmentModule.StaffEventSearchWithAppointments(Criteria)
    End Function

    ''' <summary>
    ''' This overload needs the staff-event specific criteria type, not the base criteria used by
    ''' the other staff event searches.
    ''' </summary>
    Public Function StaffEventSearchByLocation(Criteria As Model.ScheduledStaffEventSearchCriteria) As List(Of Model.StaffEvent)
        Return Model.AppointmentModule.StaffEventSearchByLocation(Criteria)
    End Function

    Public Function VendorTrainingAppointmentSearch(Criteria As Model.ScheduledVendorTrainingEventSearchCriteria) As List(Of Model.StaffEvent)
        Return Model.AppointmentModule.VendorTrainingAppointmentSearch(Criteria)
    End Function

    ''' <summary>
    ''' The result items are model search results, not WICStaff wrappers. Screens that need
    ''' WICStaffOrGenericStaff must build those themselves.
    ''' </summary>
    Public Function GetAvailableWICStaffForStaffEvent(Criteria As Model.StaffEventWICStaffSearchCriteria) As List(Of Model.StaffEventWICStaffSearchResult)
        Return Model.AppointmentModule.GetAvailableWICStaffForStaffEvent(Criteria)
    End Function

    Public Function GetClinicDefaultHoursOfOperation(ClinicID As Integer) As List(Of Model.ClinicDefaultHoursOfOperation)
        Return Model.AppointmentModule.GetClinicDefaultHoursOfOperation(ClinicID)
    End Function

    Public Function SearchAppointmentsForAvailability(Criteria As Model.AppointmentAvailabilitySearchCriteria) As List(Of Model.MasterCalendarDay)
        Return Model.AppointmentModule.SearchAppointmentsForAvailability(Criteria)
    End Function

    Public Function SearchNutritionEducationClassAvailability(Criteria As Model.NutritionEducationClassSearchCriteria) As List(Of Model.NutritionEducationClass)
        Return Model.AppointmentModule.SearchNutritionEducationClassAvailability(Criteria)
    End Function

    Public Function GetClinicHoursOfOperation(ClinicID As Integer, StartDate As Date, EndDate As Date) As List(Of Model.ClinicHoursOfOperation)
        Return Model.AppointmentModule.GetClinicHoursOfOperation(ClinicID, StartDate, EndDate)
    End Function

    ''' <summary>
    ''' Each telehealth list call takes several clinic IDs at once, so one call covers every clinic
    ''' in the list.
    ''' </summary>
    Public Function GetUpcomingTelehealthAppointments(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthAppointment)
        Return Model.AppointmentModule.GetUpcomingTelehealthAppointments(ClinicIDs)
    End Function

    Public Function GetNewTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthApptRequest)
        Return Model.AppointmentModule.GetNewTelehealthAppointmentRequestList(ClinicIDs)
    End Function

    Public Function GetRescheduleTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthApptRequest)
        Return Model.AppointmentModule.GetRescheduleTelehealthAppointmentRequestList(ClinicIDs)
    End Function

    ''' <summary>
    ''' Cancel requests come back as Model.TelehealthApptCancel. New and reschedule requests use
    ''' Model.TelehealthApptRequest.
    ''' </summary>
    Public Function GetCancelTelehealthAppointmentRequestList(ClinicIDs As List(Of Integer)) As List(Of Model.TelehealthApptCancel)
        Return Model.AppointmentModule.GetCancelTelehealthAppointmentRequestList(ClinicIDs)
    End Function

    ''' <summary>
    ''' Only the appointment ID is passed. Nothing is returned, so callers cannot tell from this
    ''' call whether the update took effect.
    ''' </summary>
    Public Sub UpdateTelehealthAppointmentUpdateStatus(AppointmentID As Integer)
        Model.AppointmentModule.UpdateTelehealthAppointmentUpdateStatus(AppointmentID)
    End Sub

End Module
