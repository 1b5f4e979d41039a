Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model

Public Class AppointmentsExport
    Inherits ViewModelBase
    ''' <summary>
    ''' The list is Shared. Each new instance replaces it for every instance with the logged-in
    ''' user's clinics.
    ''' </summary>
    Private Shared m_AllClinicsForUser As List(Of ClinicVM)
    Private m_SelectedClinic As ClinicVM
    Private m_SelectedStaff As AppointmentModule.WICStaff
    Private m_IsCheckShowAll As Boolean
    Private Const StartDateConst As String = "StartDate"
    Private Const EndDateConst As String = "EndDate"
    Private Const SelectedClinicConst As String = "SelectedClinic"
    Private Const SelectedWicStaffConst As String = "SelectedWicStaff"
    Private Const SelectedAppointmentTypeConst As String = "AppointmentSelectAllChecked"
    Private Const IsStaffSelectionEnabledConst As String = "IsStaffSelectionEnabled"
    Private m_AppointmentSelectAllChecked As Boolean
    Public Property m_StartDate As Date?
    Public Property m_EndDate As Date?

    Public Property ExportTypes As List(Of AppointmentExportTypesForView)

    Public Property IsLocationClinic As Boolean

    Public Property IsStaffSelectionEnabled As Boolean

    Public Property FirstDayOfWeek As DayOfWeek

    ''' <summary>
    ''' AppointmentsExport Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Assigning m_StartDate and m_EndDate directly skips Validate and
        ' RaisePropertyChanged, so no errors show when the screen opens.
        m_StartDate = TormevoDate.Today.Date
        ' The default range is 30 days past today. For example, a start on the 1st gives an
        ' end on the 31st of a 31-day month.
        m_EndDate = TormevoDate.Today.Date.Add(New TimeSpan(30, 0, 0, 0))

        IsLocationClinic = True
        IsStaffSelectionEnabled = True

        'Initialize the clinics for the User
        GetAllClinicWorkLocationForUser()

        'Load Export types
        LoadExportTyeps()
        FirstDayOfWeek = DayOfWeek.Sunday
        'Initialize the currently selected clinic
        SelectedClinic = New ClinicVM(Tormevo.Model.Clinic.Current)

        HelpLink = Help.Export_Appointments
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Get the default types for Export. Create the ViewObject and add for binding
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadExportTyeps()

        ExportTypes = New List(Of AppointmentExportTypesForView)
        ' The Id values are summed into a bit mask in GetAppointmentsText, so each must be a
        ' distinct power of two.
        Dim appointmentTypeAppointmentView As New AppointmentExportTypesForView With {.Id = 1, .Value = "Appointments"}
        ' The handler is attached before the item is added, so every later change to Checked
        ' re-runs the appointment type validation.
        AddHandler appointmentTypeAppointmentView.IsAppointmentTypeCheckedChanged, AddressOf IsAppointmentTypeCheckedChanged
        ExportTypes.Add(appointmentTypeAppointmentView)

        Dim appointmentTypeEventView As New AppointmentExportTypesForView With {.Id = 2, .Value = "Staff Events"}
        AddHandler appointmentTypeEventView.IsAppointmentTypeCheckedChanged, AddressOf IsAppointmentTypeCheckedChanged
        ExportTypes.Add(appointmentTypeEventView)

        Dim appointmentTypeEducationClass As New AppointmentExportTypesForView With {.Id = 4, .Value = "Nutrition Education Classes"}
        AddHandler appointmentTypeEducationClass.IsAppointmentTypeCheckedChanged, AddressOf IsAppointmentTypeCheckedChanged
        ExportTypes.Add(appointmentTypeEducationClass)
    End Sub

    Private Sub IsAppointmentTypeCheckedChanged()

        Validate(SelectedAppointmentTypeConst)
    End Sub

    ''' <summary>
    ''' Holding area for populating the wicstaff combo box for binding in the xaml
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WicStaff As List(Of AppointmentModule.WICStaff)
        Get
            Return m_wicStaffs
        End Get
        Set(value As List(Of AppointmentModule.WICStaff))
            m_wicStaffs = value
            RaisePropertyChanged("WicStaff")
        End Set
    End Property
    Private m_wicStaffs As List(Of AppointmentModule.WICStaff)
    ''' <summary>
    ''' Holds the list clinics for the User
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Clinics() As List(Of ClinicVM)
        Get
            Return m_AllClinicsForUser
        End Get
    End Property

    ''' <summary>
    ''' Get all the workkocation clinics for the user
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetAllClinicWorkLocationForUser()
        Dim userClinics = ConvertToClinicVM(AppUser.LoggedInUser.Clinics)

        ' Skips entries with no Clinic and clinics that are checked out.
        m_AllClinicsForUser = (From _C In userClinics
                               Where _C.Clinic IsNot Nothing AndAlso Not _C.Clinic.IsCheckedOut
                               Select _C).ToList()
    End Sub

    ''' <summary>
    ''' populate WICstaff based on selected clinic in the Clinic dropdown
    ''' </summary>
    ''' <param name="clinicId">selected clinicId</param>
    ''' <remarks></remarks>
    Private Sub PopulateWicStaff(clinicId As Integer)
        ' Only ID and Configuration are set on this Clinic. WICStaffs is read from this
        ' instance.
        Dim curClinic As New Tormevo.Model.Clinic
        curClinic.ID = clinicId
        curClinic.Configuration = ClinicConfiguration.GetClinicConfiguration(clinicId)
        If curClinic.Configuration.UsesResourceBasedTemplates Then
            IsStaffSelectionEnabled = True

            ' Cleared before the list is replaced, so a staff member from the previous clinic
            ' is not sent with the export.
            SelectedWicStaff = Nothing
            WicStaff = curClinic.WICStaffs.Select(Function(ws) New AppointmentModule.WICStaff(ws)).ToList()
            RaisePropertyChanged(SelectedWicStaffConst)
            RaisePropertyChanged(IsStaffSelectionEnabledConst)

        Else
            IsStaffSelectionEnabled = False
            SelectedWicStaff = Nothing
            RaisePropertyChanged(IsStaffSelectionEnabledConst)

        End If

    End Sub

    ''' <summary>
    ''' Convert the clinic list to a view friendly list
    ''' </summary>
    ''' <param name="Clinics"></param>
    ''' <remarks></remarks>
    Private Function ConvertToClinicVM(Clinics As IList(Of Tormevo.Model.Clinic)) As List(Of ClinicVM)
        Dim VmClinics As List(Of ClinicVM) = New List(Of ClinicVM)
        For Each _clinic As Tormevo.Model.Clinic In Clinics
            Dim _clinicVM As New ClinicVM
            _clinicVM.Clinic = _clinic
            VmClinics.Add(_clinicVM)
        Next
        Return VmClinics
    End Function

    ''' <summary>
    ''' Get or set the SelectedWicStaff.  Raise the PropertyChanged event for the selected wicstaff
    ''' and the SelectedStaff Observable Collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedWicStaff As AppointmentModule.WICStaff
        Get
            Return m_SelectedStaff
        End Get
        Set(value As AppointmentModule.WICStaff)
            m_SelectedStaff = value
            Validate(SelectedWicStaffConst)
            RaisePropertyChanged(SelectedWicStaffConst)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the SelectedClinic.  Raise the PropertyChanged event for the selected location
    ''' and the SelectedLocations Observable Collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            m_SelectedClinic = value
            ' Validation runs before PopulateWicStaff. Clearing SelectedWicStaff there calls
            ' Validate(SelectedWicStaffConst), which has no matching case and only refreshes
            ' summary visibility.
            Validate(SelectedClinicConst)
            If Not m_SelectedClinic Is Nothing Then
                PopulateWicStaff(m_SelectedClinic.ID)
            End If

            RaisePropertyChanged(SelectedClinicConst)
        End Set
    End Property

    ''' <summary>
    ''' Get the checkbox checked state of Show All 
    ''' </summary>
    ''' <value>If the checkboxes are checked value is true, false otherwise</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsCheckShowAll As Boolean
        Get
            Return m_IsCheckShowAll
        End Get
        Set(value As Boolean)
            m_IsCheckShowAll = value

            If m_IsCheckShowAll Then
                ' "AtleastSelectOneTemplateType" has no case in Validate(String), so this call
                ' only refreshes the error summary visibility.
                Validate("AtleastSelectOneTemplateType")
            Else
                ClearValidationErrors("AtleastSelectOneTemplateType")
            End If

            RaisePropertyChanged("IsCheckShowAll")
        End Set
    End Property

    ''' <summary>
    ''' Check and Uncheck checkboxes inside a repeater using Select All option
    ''' </summary>
    ''' <remarks></remarks>
    Public Property AppointmentSelectAllChecked As Boolean
        Get
            Return m_AppointmentSelectAllChecked
        End Get
        Set(value As Boolean)
            m_AppointmentSelectAllChecked = value
            If m_AppointmentSelectAllChecked Then
                'Check all the checkboxes
                If ExportTypes IsNot Nothing AndAlso ExportTypes.Count > 0 Then
                    ' Each Checked assignment raises IsAppointmentTypeCheckedChanged, so
                    ' validation runs once per item.
                    For Each AppointmentShowRecord In ExportTypes
                        AppointmentShowRecord.Checked = True
                    Next
                End If
            Else
                'Uncheck all the checkboxes
                If ExportTypes IsNot Nothing AndAlso ExportTypes.Count > 0 Then
                    For Each AppointmentShowRecord In ExportTypes
                        AppointmentShowRecord.Checked = False
                    Next
                End If
            End If

            'If AppointmentSelectAllChecked is picked or not Validate AppointmentType
            RaisePropertyChanged(SelectedAppointmentTypeConst)
        End Set
    End Property
    ''' <summary>
    ''' Get or set the StartDate.  Raise the PropertyChanged event for the StartDate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property StartDate As Date?
        Get
            Return m_StartDate
        End Get
        Set(value As Date?)
            m_StartDate = value
            Validate(StartDateConst)
            RaisePropertyChanged(StartDateConst)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the endDate.  Raise the PropertyChanged event for the endDate
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EndDate As Date?
        Get
            Return m_EndDate
        End Get
        Set(value As Date?)
            m_EndDate = value
            Validate(EndDateConst)
            RaisePropertyChanged(EndDateConst)
        End Set
    End Property
#End Region

#Region "Validate"
    ''' <summary>
    ''' Validates The entire Export. This method should be called when the Save button was pressed
    ''' </summary>
    ''' <returns>True if validated, False otherwise</returns>
    ''' <remarks></remarks>
    Private Function Validate() As Boolean
        ' Clears every key first, so per-field errors left from earlier edits don't linger
        ' after a full validation.
        ClearAllValidationErrors()
        Dim validationErrorCount As Integer = 0
        'Checks if StartDate Date is empty.
        If (m_StartDate Is Nothing OrElse m_StartDate = Date.MinValue) Then
            validationErrorCount += 1
            AddValidationError(StartDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.StartDateEmpty, MessageType.Erratum)
            RaisePropertyChanged(StartDateConst)
        End If

        'Checks if EndDate  is empty.
        If (m_EndDate Is Nothing OrElse m_EndDate = Date.MinValue) Then
            validationErrorCount += 1
            AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateEmpty, MessageType.Erratum)
            RaisePropertyChanged(EndDateConst)
        End If


        ' The comparisons run only when both dates are present. The clinic and type checks
        ' come after this point, so their errors never suppress the date checks.
        If validationErrorCount = 0 Then
            'Checks if StartDate is less than current 
            If (StartDate IsNot Nothing AndAlso StartDate.Value < Date.Parse(TormevoDate.ToShortDateString)) Then
                validationErrorCount += 1
                AddValidationError(StartDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.StartDateBeforeCurrentDate, MessageType.Erratum)
                RaisePropertyChanged(StartDateConst)
            End If

            'Checks if EndDate is less than current 
            If (EndDate IsNot Nothing AndAlso EndDate.Value < Date.Parse(TormevoDate.ToShortDateString)) Then
                validationErrorCount += 1
                AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateBeforeCurrentDate, MessageType.Erratum)
                RaisePropertyChanged(EndDateConst)
            End If

            'Checks if StartDate is less than the EndDate.
            If (StartDate IsNot Nothing AndAlso EndDate IsNot Nothing AndAlso StartDate.Value.Date > EndDate.Value.Date) Then
                validationErrorCount += 1
                AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateBeforeStartDate, MessageType.Erratum)
                RaisePropertyChanged(EndDateConst)
            End If


        End If

        If SelectedClinic Is Nothing Then
            validationErrorCount += 1
            AddValidationError(SelectedClinicConst, StringTable.FamilySearch.ValidationErrorMessages.SelectedClinic, MessageType.Erratum)
            RaisePropertyChanged(SelectedClinicConst)
        End If

        ' List.FindAll returns an empty list, not Nothing, when no item is checked, so Count =
        ' 0 is the case that matters.
        Dim checkedAppointmentTypes As List(Of AppointmentExportTypesForView) = ExportTypes.FindAll(AddressOf FindChecked)
        If checkedAppointmentTypes Is Nothing OrElse checkedAppointmentTypes.Count = 0 Then
            validationErrorCount += 1
            AddValidationError(SelectedAppointmentTypeConst, StringTable.AppointmentsExport.ValidationErrorMessages.SelectAppointmentType, MessageType.Erratum)
            RaisePropertyChanged(SelectedAppointmentTypeConst)
        End If


        ' Also hides the summary when a new full validation finds no errors.
        IsValidationErrorSummaryVisible = validationErrorCount > 0
        Return validationErrorCount = 0
    End Function

    Private Function FindChecked(exType As AppointmentExportTypesForView) As Boolean

        Return exType.Checked
    End Function

    ''' <summary>
    ''' Validate the property from the view to DB using propertyName parameter from xaml
    ''' </summary>
    ''' <param name="propertyName">The name of the property to be validated</param>
    ''' <remarks></remarks>
    Private Sub Validate(propertyName As String)
        Select Case propertyName
            Case SelectedClinicConst
                'Checks if the Clinic is null.
                ClearValidationErrors(SelectedClinicConst)
                If SelectedClinic Is Nothing Then
                    AddValidationError(SelectedClinicConst, StringTable.FamilySearch.ValidationErrorMessages.SelectedClinic, MessageType.Erratum)
                End If
            Case SelectedAppointmentTypeConst
                'Checks AppointmentTypes is null.
                ClearValidationErrors(SelectedAppointmentTypeConst)
                Dim checkedAppointmentTypes As List(Of AppointmentExportTypesForView) = ExportTypes.FindAll(AddressOf FindChecked)
                If checkedAppointmentTypes Is Nothing OrElse checkedAppointmentTypes.Count = 0 Then
                    AddValidationError(SelectedAppointmentTypeConst, StringTable.AppointmentsExport.ValidationErrorMessages.SelectAppointmentType, MessageType.Erratum)
                End If
            Case StartDateConst
                ClearValidationErrors(StartDateConst)
                'Checks if StartDate  is empty.
                If (m_StartDate Is Nothing OrElse m_StartDate = Date.MinValue) Then
                    AddValidationError(StartDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.StartDateEmpty, MessageType.Erratum)
                End If
                'Checks if StartDate is less than current 
                If (StartDate IsNot Nothing AndAlso StartDate.Value < Date.Parse(TormevoDate.ToShortDateString)) Then
                    AddValidationError(StartDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.StartDateBeforeCurrentDate, MessageType.Erratum)
                End If
            Case EndDateConst
                ClearValidationErrors(EndDateConst)
                'Checks if endDate is empty.
                If (m_EndDate Is Nothing OrElse m_EndDate = Date.MinValue) Then
                    AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateEmpty, MessageType.Erratum)
                End If
                'Checks if EndDate is less than current 
                If (EndDate IsNot Nothing AndAlso EndDate.Value < Date.Parse(TormevoDate.ToShortDateString)) Then
                    AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateBeforeCurrentDate, MessageType.Erratum)
                End If
                'Checks if Enddate is less than Startdate.
                If (StartDate IsNot Nothing AndAlso EndDate IsNot Nothing AndAlso StartDate.Value.Date > EndDate.Value.Date) Then
                    AddValidationError(EndDateConst, StringTable.AppointmentsExport.ValidationErrorMessages.EndDateBeforeStartDate, MessageType.Erratum)
                End If
        End Select

        'For handling high errors.
        IsValidationErrorSummaryVisible = ValidationErrors.Count > 0
    End Sub

#End Region

#Region "Commands"
    ''' <summary>
    ''' Get the command used for the Export command on Appointment export.
    ''' </summary>
    ''' <value>The command</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ExportCommand As ICommand
        Get
            ' A new RelayCommand is created on each read. The export can run only while the
            ' user has access 30037.
            Return New RelayCommand(AddressOf OnExport, Function() SecurityManager.HasAccess(30037))
        End Get
    End Property

    Private Sub OnExport(ByVal NavigateTo As Object)
        If Validate() Then
            Try
                ' The Finally block restores the cursor even when building the text or saving
                ' the file throws. Such an exception still leaves OnExport.
                Mouse.OverrideCursor = Cursors.Wait

                Dim AppointmentICS As String = GetAppointmentsText()

                ' An empty result means nothing matched, so no dialog opens and only a status
                ' message is posted.
                If Not String.IsNullOrEmpty(AppointmentICS) Then

                    'Define the save dialog box
                    Using saveFileDialog1 As New Forms.SaveFileDialog
                        With saveFileDialog1
                            .DefaultExt = "ics"
                            .Filter = "ICS files (*.ics)|*.ics|All files (*.*)|*.*"
                            .FilterIndex = 1
                            ' The timestamp runs from year to second in 14 digits. Two exports
                            ' in the same second get the same default name, and
                            ' OverwritePrompt asks before replacing the file.
                            .FileName = "AppointmentsExport" & TormevoDate.ToString("yyyyMMddHHmmss") & ".ics"
                            .OverwritePrompt = True
                            .Title = "Appointments Export"

                            'If the user chooses a location then save the file
                            If (.ShowDialog() = Forms.DialogResult.OK) Then
                                Dim sucess As Boolean = SaveFile(.FileName, AppointmentICS)
                                ' SaveFile returns True or throws, so the status message is
                                ' posted after every save that completes.
                                If sucess Then
                                    PostStatusMessage("Appointments Export saved to " & .FileName & ".", StatusMessageTypeEnum.Informational)
                                End If
                            End If
                        End With
                    End Using

                Else
                    PostStatusMessage(StringTable.AppointmentsExport.StatusMessages.NoAppointmentsToExport, StatusMessageTypeEnum.Informational)
                End If

            Finally
                Mouse.OverrideCursor = Nothing
            End Try
        End If
    End Sub

#End Region

#Region "Appointments Export"

    Public Function GetAppointmentsText() As String
        Dim exportList As List(Of AppointmentICSExport)

        Try
            Dim exportTypeChecked As List(Of AppointmentExportTypesForView) = ExportTypes.FindAll(AddressOf FindChecked)
            Dim exportType As Integer = 0
            If exportTypeChecked IsNot Nothing Then
                For Each _item In exportTypeChecked
                    ' Each Id is a distinct power of two (1, 2, 4), so the sum is a bit mask.
                    ' For example, Appointments plus Nutrition Education Classes gives 1 + 4 =
                    ' 5. A new export type needs the next unused power of two (8), or sums
                    ' become ambiguous.
                    exportType = exportType + _item.Id
                Next
            End If

            ' Assumes Validate() has passed. A null SelectedClinic or an empty StartDate or
            ' EndDate throws here when this public method is called directly.
            If (SelectedWicStaff Is Nothing) Then
                ' When no staff member is selected, Nothing is passed as the staff.
                exportList = AppointmentICSExport.GetAppointmentsForExport(exportType, SelectedClinic.ID, Nothing, StartDate.Value, EndDate.Value)
            Else
                exportList = AppointmentICSExport.GetAppointmentsForExport(exportType, SelectedClinic.ID, SelectedWicStaff.ID, StartDate.Value, EndDate.Value)
            End If


            ' Declare the string builder
            Dim sb As New Text.StringBuilder

            ' Add a line for each appointment, using NewLine as the delimiter.
            For Each Export In exportList
                'Append a Line and the Methos build the text

                sb.AppendLine(AppointmentICSExport.GetCalanderEvent(Export).EmitText)

            Next

            ' Return the text of the StringBuilder as a string
            Return sb.ToString

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Preconditions: a non-empty path, non-empty content and an existing directory. Each
    ''' failure throws instead of returning False.
    ''' </summary>
    Private Function SaveFile(FilePath As String, Content As String) As Boolean
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
        If String.IsNullOrEmpty(Content) Then Throw New ArgumentException("Content cannot be Nothing or empty.")
        If Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Throw New DirectoryNotFoundException("The directory specified in FilePath does not exist.")

        ' File.Create creates or truncates the file, then closes it before the writer opens
        ' the same path.
        Dim fs As FileStream = File.Create(FilePath)
        fs.Close()

        ' This StreamWriter constructor overwrites the file and writes UTF-8.
        Using sw As New StreamWriter(FilePath)
            sw.Write(Content)
            sw.Close()
        End Using

        Return True
    End Function


#End Region

#Region "Cancel"
    ''' <summary>
    ''' Get the command used for canceling
    ''' </summary>
    ''' <value>The command</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnCancel(ByVal e As Object)
        ' Navigates back with no payload. Nothing is saved or validated.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub
#End Region

End Class

''' <summary>
''' This class is used to build the export week layout to which can only be exported. And not saved to the DB.
''' </summary>
''' <remarks></remarks>
Public Class AppointmentExportTypesForView
    Inherits ViewModelBase
    ''' <summary>
    ''' Each instance is one export kind. Id is its bit value and Value is its display text.
    ''' </summary>
    Private m_IsChecked As Boolean
    Public Delegate Sub IsAppointmentTypeCheckedChangedEventHandler()

    Public Event IsAppointmentTypeCheckedChanged As IsAppointmentTypeCheckedChangedEventHandler

    Public Property Id As Integer

    Public Property Value As String

    Public Property Checked As Boolean
        Get
            Return m_IsChecked
        End Get
        Set(value As Boolean)
            ' The event is raised on every assignment, even when the value is unchanged.
            m_IsChecked = value

            ' Raised before PropertyChanged, so the owner's validation has already run when
            ' the view sees the new value.
            RaiseEvent IsAppointmentTypeCheckedChanged()
            RaisePropertyChanged("Checked")
        End Set
    End Property

End Class
