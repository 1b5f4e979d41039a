' Lets a user pick one of the selected clinic's appointment types, tick which navigation pages
' belong to it, and save that set. Changing SelectedAppointmentTypeID reloads NavPages from the
' model and clears the cached audit details, which are rebuilt lazily on the next read. Each
' loaded NavPage reports ticks through SelectionChanged, which sets PageIsDirty. While the page is
' dirty, a new type choice is held back behind a Yes/No prompt and applied only in
' OnSelectedAppointmentTypeIDChanged. Save validates first, writes only the ticked pages, then
' clears the dirty flag.
Imports Tormevo.Model
Imports System.Windows
Imports Tormevo.Clinic.ViewModel.StringTable
Imports Tormevo.Clinic.ViewModel.Events

Public Class NavPageByAppointmentType
    Inherits ViewModelBase
    ''' <summary>
    ''' Zero when the user has no selected clinic location, which leaves AppointmentTypes unset and
    ''' NavPages as Nothing.
    ''' </summary>
    Private Property ClinicID As Integer

    Private m_AuditDetailsVM As AuditDetails

    Public Property AuditDetailsVM() As AuditDetails
        Get
            ' Built on the first read after LoadAppointmentTypeNavPages clears it; it stays
            ' Nothing when no appointment type is selected, because InitializeAuditDetails fills
            ' it only for an ID above zero.
            If m_AuditDetailsVM Is Nothing Then
                InitializeAuditDetails()
            End If
            Return m_AuditDetailsVM
        End Get
        Set(ByVal value As AuditDetails)
            m_AuditDetailsVM = value
            RaisePropertyChanged("AuditDetailsVM")
        End Set
    End Property

    Private m_NavPages As List(Of NavPage)
    Public Property NavPages() As List(Of NavPage)
        Get
            Return m_NavPages
        End Get
        Set(ByVal value As List(Of NavPage))
            m_NavPages = value
            RaisePropertyChanged("NavPages")
        End Set
    End Property
    Public Property AppointmentTypes As Dictionary(Of Integer, String)

    Private m_SelectedAppointmentTypeID As Integer
    Public Property SelectedAppointmentTypeID As Integer
        Get
            Return m_SelectedAppointmentTypeID
        End Get
        Set(ByVal value As Integer)
            ' With unsaved ticks the value is not stored here; it travels as the message box
            ' parameter and is applied only if the user answers Yes.
            If Not PageIsDirty Then
                m_SelectedAppointmentTypeID = value
                RaisePropertyChanged("SelectedAppointmentTypeID")
                LoadAppointmentTypeNavPages()

            Else
                ShowMessageBox(ValidationErrorMessages.NavPageByAppointmentType.PromptMessages.LoseChanges,
                               "Confirm Lose Changes",
                               System.Windows.MessageBoxButton.YesNo,
                               System.Windows.MessageBoxImage.Question,
                               value,
                               AddressOf OnSelectedAppointmentTypeIDChanged,
                               True,
                               False)
            End If
        End Set
    End Property

    Public ReadOnly Property PageIsEditable As Boolean
        Get
            Return Not PageIsReadOnly
        End Get
    End Property


    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' Enabled only while the page is editable and has unsaved changes.
            Return New RelayCommand(Sub(o)
                                        Save()
                                    End Sub, Function(a) PageIsEditable And PageIsDirty)

        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        Cancel()
                                    End Sub)

        End Get
    End Property


    Public Sub New()
        ClinicID = If(AppUser.SelectedClinicLocation IsNot Nothing, AppUser.SelectedClinicLocation.ID, 0)
        If ClinicID > 0 Then
            AppointmentTypes = AppointmentType.GetByClinic(ClinicID).ToDictionary(Function(e) e.ID, Function(e) e.Name)
            ' Assigned through the property so that the setter's load path runs; with an empty
            ' dictionary FirstOrDefault gives 0, and LoadAppointmentTypeNavPages then sets
            ' NavPages to Nothing.
            SelectedAppointmentTypeID = AppointmentTypes.Select(Function(e) e.Key).FirstOrDefault
        End If
        HelpLink = viewmodel.Help.Appointment_Type_Navigation

    End Sub
    Private Sub InitializeAuditDetails()
        If SelectedAppointmentTypeID > 0 Then
            m_AuditDetailsVM = New AuditDetails
            Dim oAppointmentType As AppointmentType = AppointmentType.GetAppointmentTypebyID(SelectedAppointmentTypeID)
            m_AuditDetailsVM.CreatedDate = oAppointmentType.CreatedDate
            m_AuditDetailsVM.CreatedByUser = AppUser.GetUser(oAppointmentType.CreatedByAppUserID).UserName
            m_AuditDetailsVM.LastModifiedDate = oAppointmentType.LastModifiedDate
            m_AuditDetailsVM.LastModifiedByUser = AppUser.GetUser(oAppointmentType.LastModifiedByAppUserID).UserName
        End If
    End Sub
    Private Sub LoadAppointmentTypeNavPages()
        ' Setting Nothing through the property raises the change notice, so a bound view reads
        ' AuditDetailsVM again and the getter rebuilds it for the new type.
        AuditDetailsVM = Nothing
        If ClinicID > 0 And SelectedAppointmentTypeID > 0 Then
            Dim oAppTypNavPages As List(Of NavPagesByAppointmentType) =
                NavPagesByAppointmentType.GetNavPages(SelectedAppointmentTypeID)
            Dim oNavPages As New List(Of NavPage)(oAppTypNavPages.Count)
            For Each otmpNavPage As NavPagesByAppointmentType In oAppTypNavPages
                ' Selected is set in the initializer before the handler is attached, so loading
                ' does not mark the page dirty; only later ticks do.
                Dim oNavPage = New NavPage() With {.NavPageID = otmpNavPage.NavPageID, .Name = otmpNavPage.NavPageName, .Selected = otmpNavPage.Selected}
                oNavPages.Add(oNavPage)
                AddHandler oNavPage.SelectionChanged, Sub() PageIsDirty = True
            Next
            NavPages = oNavPages

        Else
            NavPages = Nothing
        End If

    End Sub
    Private Sub Save()
        ' Validate returns True only when no page is ticked and False otherwise, so this branch
        ' saves when at least one page is ticked.
        If Not Validate() Then

            ' Only ticked pages are sent, each with Selected True; unticked pages are left out of
            ' the list rather than sent as False.
            Dim oNavPagesToSave As List(Of Model.NavPagesByAppointmentType) = NavPages.Where(Function(x) x.Selected).Select(Function(o) New Model.NavPagesByAppointmentType With {.NavPageID = o.NavPageID, .Selected = True}).ToList
            Model.NavPagesByAppointmentType.SaveNavPages(SelectedAppointmentTypeID, oNavPagesToSave)

            PageIsDirty = False
            PostStatusMessage(StringTable.ValidationErrorMessages.NavPageByAppointmentType.InformationMessages.AppointmentTypeSaved)

        Else
            IsValidationErrorSummaryVisible = True
        End If

    End Sub
    Private Sub Cancel()
        'Go back to the previous page in the navigation stack without saving
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub OnSelectedAppointmentTypeIDChanged(ByVal arg As MessageBoxButtonPressedEventArgs)
        If arg.Result = MessageBoxResult.Yes Then

            ' Writes the backing field directly so the setter's dirty check does not prompt a
            ' second time.
            m_SelectedAppointmentTypeID = CInt(arg.PassedParameter)
            PageIsDirty = False
            LoadAppointmentTypeNavPages()
        End If
        ' Raised after either answer; after No, the bound selector rereads the unchanged ID and
        ' returns to the previous type.
        RaisePropertyChanged("SelectedAppointmentTypeID")
    End Sub
    Private Function Validate() As Boolean
        ' Errors from an earlier attempt are cleared first, so the summary reflects only this
        ' check.
        ClearAllValidationErrors()

        Dim oSelectedNavPages As List(Of NavPage) = NavPages.Where(Function(x) x.Selected).ToList
        If oSelectedNavPages IsNot Nothing _
            AndAlso oSelectedNavPages.Count = 0 Then
            AddValidationError("Selected", ValidationErrorMessages.NavPageByAppointmentType.ErrorMessages.LinkNotSelected,
                            MessageType.Erratum)
            Return True

        End If

    End Function

#Region "Nested Classes"
    Public Class NavPage
        Public Property NavPageID As Integer
        Public Property Name As String
        Private m_Selected As Boolean
        Public Property Selected As Boolean
            Get
                Return m_Selected

            End Get
            Set(value As Boolean)
                m_Selected = value
                ' Raised on every assignment, even when the value is unchanged, so re-setting the
                ' same value still marks the page dirty once a handler is attached.
                RaiseEvent SelectionChanged()
            End Set
        End Property

        Protected Friend Event SelectionChanged()
    End Class

#End Region

End Class
