' A view model for walk-in scheduling that finds a family, builds one appointment row per
' suggested visit for its living members, and checks the selected rows before booking. A family is
' found either by typing a WicID and running SearchFamily, or by another screen calling
' OnFamilySelected. Both paths end in LoadAppointments, which replaces FamilyAppointments. The
' AreAllAppointmentsSelected flag is kept in step with the rows' IsSelected values by the
' event-aggregator handler and by OnFamilyAppointmentSelectionChanged. The events ask the view to
' open the search, new-family and add-participant screens, and tell it when the grid has been
' rebuilt.
Imports Tormevo.Clinic.ViewModel.AppointmentAvailabilitySearch
Imports Tormevo.Common.WebServices._1_0.Model.Model.Appointment
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class FamilyWalkInAppointment
    Inherits ViewModelBase

#Region "Public Event"
    Public Event FamilySelected(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
    Public Event ShowSearchFamily()
    Public Event ShowNewFamily()
    Public Event ShowAddParticipant(selectedFamily As Family)
    Public Event AppointmentGridLoaded()

#End Region

#Region "Private members"
    Private Property ClinicID As Integer
    ''' <summary>
    ''' Resolved once in the constructor from the logged-in user's clinics, and passed to every
    ''' AppointmentTypeSearchFilter this class creates.
    ''' </summary>
    Private Property m_Clinic As Tormevo.Model.Clinic
    Private m_SelectedFamily As Family
    Public Property AppointmentTypes As List(Of Tormevo.Model.AppointmentType)
    Private m_WicID As String
    ''' <summary>
    ''' Only stored and announced in the code here; nothing in this class reads it.
    ''' </summary>
    Private m_SelectedFamilyAppointmentIndex As Integer
    Private m_AreAllAppointmentsSelected As Boolean

    ''' <summary>
    ''' Nothing until a family is loaded or a row is added, and reset to Nothing by Clear,
    ''' SearchFamily and a load with no family.
    ''' </summary>
    Private m_FamilyAppointments As ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter)
    Private m_CanCreateNewFamily As Boolean

#End Region

#Region "Public Property"
    Public Property SelectedFamily As Family
        Get
            Return m_SelectedFamily
        End Get
        Set(value As Family)
            m_SelectedFamily = value
            ' IsFamilySelected and Individuals are computed from this field, so both are announced
            ' so their bindings re-read them.
            RaisePropertyChanged("IsFamilySelected", "Individuals")
        End Set
    End Property
    Public ReadOnly Property Individuals As List(Of Individual)
        Get
            If SelectedFamily IsNot Nothing Then
                Return SelectedFamily.LivingIndividuals
            End If
            Return Nothing
        End Get
    End Property
    Public Property WicID As String
        Get
            Return m_WicID
        End Get
        Set(value As String)
            m_WicID = value
            RaisePropertyChanged("WicID")
        End Set
    End Property

    Public Property SelectedFamilyAppointmentIndex As Integer
        Get
            Return m_SelectedFamilyAppointmentIndex
        End Get
        Set(value As Integer)
            m_SelectedFamilyAppointmentIndex = value
            RaisePropertyChanged("SelectedFamilyAppointmentIndex")
        End Set
    End Property

    Public Property AreAllAppointmentsSelected As Boolean
        Get
            Return m_AreAllAppointmentsSelected
        End Get
        Set(ByVal value As Boolean)

            m_AreAllAppointmentsSelected = value
            ' Setting the flag pushes the same value onto every row, which makes it a select-all
            ' or clear-all switch. Before any family is loaded, the flag is only stored.
            If Me.FamilyAppointments IsNot Nothing Then
                For Each Appointment As AppointmentTypeSearchFilter In Me.FamilyAppointments
                    Appointment.IsSelected = value
                Next
            End If
            RaisePropertyChanged("AreAllAppointmentsSelected")
        End Set
    End Property

    Public Property FamilyAppointments As ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter)
        Get
            Return m_FamilyAppointments
        End Get
        Set(value As ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter))
            m_FamilyAppointments = value
            RaisePropertyChanged("FamilyAppointments")
        End Set
    End Property

    Public ReadOnly Property IsFamilySelected As Boolean
        Get
            Return SelectedFamily IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property SelectedAppointments As IEnumerable(Of AppointmentTypeSearchFilter)
        Get
            If (Me.SelectedFamily IsNot Nothing) Then
                ' A lazy filter over the live collection, so enumerating it later reflects the
                ' IsSelected values at that time. It returns Nothing rather than an empty sequence
                ' when there is no family or no collection.
                Return If(Me.FamilyAppointments IsNot Nothing, Me.FamilyAppointments.Where(Function(e) e.IsSelected), Nothing)
            End If
            Return Nothing
        End Get
    End Property

    Public Property CanCreateNewFamily As Boolean
        Get
            Return m_CanCreateNewFamily
        End Get
        Set(value As Boolean)
            m_CanCreateNewFamily = value
            RaisePropertyChanged("CanCreateNewFamily")
        End Set
    End Property

#End Region

#Region "Command"
    Public ReadOnly Property SearchFamilyCommand As ICommand
        Get
            ' Each read of a command property builds a new RelayCommand. No can-execute test is
            ' supplied, so the guards are inside the called methods.
            Dim c = New RelayCommand(Sub(o)
                                         SearchFamily()
                                     End Sub)

            Return c
        End Get
    End Property

    Public ReadOnly Property NewFamilyCommand As ICommand
        Get
            Dim c = New RelayCommand(Sub(o)
                                         RaiseEvent ShowNewFamily()
                                     End Sub)

            Return c
        End Get
    End Property

    Public ReadOnly Property AddParticipantCommand As ICommand
        Get
            Dim newCommand As New RelayCommand(Sub(o)
                                                   AddParticipant()
                                               End Sub)

            Return newCommand
        End Get
    End Property

    Public ReadOnly Property AddAppointmentCommand As ICommand
        Get
            Dim newCommand As New RelayCommand(Sub(o)
                                                   AddAppointment()
                                               End Sub)

            Return newCommand
        End Get
    End Property

    Public ReadOnly Property RemoveAppointmentCommand As ICommand
        Get
            Return New RelayCommand(Sub(o)
                                        ' The command parameter is expected to be the row being
                                        ' removed. A value that is not in the collection leaves
                                        ' the collection untouched.
                                        RemoveAppointment(CType(o, AppointmentTypeSearchFilter))
                                    End Sub)
        End Get
    End Property

#End Region

#Region "Public Method"

    Sub New(ByVal clinicID As Integer)
        EventAggregatorservice.EventService.GetEvent(Of AppointmentAvailabilitySearch.AppointmentTypeFilterValueChanged).Unsubscribe(AddressOf OnAppointmentTypeFilterValueChanged)
        Me.ClinicID = clinicID
        ' Single throws if the logged-in user has no clinic with this ID, or has more than one.
        Me.m_Clinic = AppUser.LoggedInUser.Clinics.Single(Function(_C) _C.ID = clinicID)
        Initialize()
    End Sub

    Public Sub Clear()
        SelectedFamily = Nothing
        FamilyAppointments = Nothing
        WicID = Nothing
    End Sub

    ''' <summary>
    ''' Returns True, and leaves ErrorMessage unchanged, when there are no rows or no row is
    ''' selected. Only the first failing check sets the message: missing individual, then missing
    ''' type, then missing time, then duplicates.
    ''' </summary>
    Public Function Validate(ByRef ErrorMessage As String) As Boolean
        Dim RetVal As Boolean = True
        If Me.FamilyAppointments IsNot Nothing AndAlso Me.FamilyAppointments.Any(Function(_A As AppointmentTypeSearchFilter) _A.IsSelected) Then
            If Me.FamilyAppointments.Any(Function(_AT As AppointmentTypeSearchFilter) _AT.IsSelected AndAlso _AT.SelectedIndividual Is Nothing) Then
                ErrorMessage = StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.IndividualRequired
                RetVal = False
            ElseIf Me.FamilyAppointments.Any(Function(_AT As AppointmentTypeSearchFilter) _AT.IsSelected AndAlso _AT.SelectedAppointmentType Is Nothing) Then
                ErrorMessage = StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTypeRequired
                RetVal = False
            ElseIf Me.FamilyAppointments.Any(Function(_AT As AppointmentTypeSearchFilter) _AT.IsSelected AndAlso _AT.SelectedAppointmentTime Is Nothing) Then
                ErrorMessage = StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.AppointmentTimeRequired
                RetVal = False
            Else
                Dim CheckGroup As AppointmentTypeSearchFilter
                ' For each row, this counts the selected rows with the same individual ID and type
                ' ID. If the row itself is selected it counts itself, so more than one means a
                ' real duplicate. For example, two selected rows for individual 5 with type 3 give
                ' a count of 2 at row 0, so validation fails. If one of the two rows is
                ' unselected, the count is 1 and validation passes.
                For i As Integer = 0 To Me.FamilyAppointments.Count - 1
                    CheckGroup = Me.FamilyAppointments(i)
                    Dim iCount = Me.FamilyAppointments.Where(Function(_F As AppointmentTypeSearchFilter) _F.IsSelected AndAlso _F.SelectedIndividual IsNot Nothing AndAlso _
                        CheckGroup.SelectedIndividual IsNot Nothing AndAlso _F.SelectedAppointmentType IsNot Nothing AndAlso CheckGroup.SelectedAppointmentType IsNot Nothing AndAlso _
                        _F.SelectedIndividual.ID = CheckGroup.SelectedIndividual.ID AndAlso _F.SelectedAppointmentType.ID = CheckGroup.SelectedAppointmentType.ID).Count
                    If iCount > 1 Then
                        ErrorMessage = StringTable.Appointment.Scheduling.AppointmentAvailabilitySearch.AppointmentTypeSearchFilter.ValidationErrorMessages.DuplicateAppointmentTypeCheck
                        RetVal = False
                        Exit For
                    End If
                Next
            End If
        End If
        Return RetVal

    End Function
#End Region

#Region "Initialize"
    Private Sub Initialize()
        ' Worked out once at construction, so a later change in the rule is not seen by this
        ' instance.
        Me.CanCreateNewFamily = FamilySearch.CanCreateNewFamily()
        ' Each row publishes this event when its values change, so the select-all flag can follow
        ' single-row checkbox changes.
        EventAggregatorservice.EventService.GetEvent(Of AppointmentAvailabilitySearch.AppointmentTypeFilterValueChanged).Subscribe(AddressOf OnAppointmentTypeFilterValueChanged)
    End Sub

    Private Sub LoadAppointments()
        If (SelectedFamily IsNot Nothing) Then
            Dim appointmentFilters As ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter) = New ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter)()
            ' Each tuple's Item1 is the individual ID and Item4 is the appointment type ID.
            ' Ordering by Item1 sets the base order that the stable first-name sort further down
            ' keeps.
            Dim possibleAppointments =
                From i In SelectedFamily.GetNextPossibleAppointmentsForIndividuals(Nothing)
                  Order By i.Item1
                  Select i
            For Each possibleAppointment In possibleAppointments
                Dim individualId As Integer = possibleAppointment.Item1
                ' SingleOrDefault gives Nothing when the ID is not among the living members, and
                ' the row is then built with no individual.
                Dim individual As Individual = SelectedFamily.LivingIndividuals.Where(Function(_Ind) _Ind.ID = individualId).SingleOrDefault()
                Dim appointmentTypeId As Integer = possibleAppointment.Item4
                Dim appointmentFilter As AppointmentTypeSearchFilter
                appointmentFilter = New AppointmentTypeSearchFilter(individual, appointmentTypeId, m_Clinic)
                appointmentFilters.Add(appointmentFilter)
            Next
            Dim fbiAppointmentType As Tormevo.Model.AppointmentType = Nothing
            fbiAppointmentType = m_Clinic.FoodBenefitIssuanceAppointmentType
            For Each individual In m_SelectedFamily.LivingIndividuals
                ' AndAlso binds tighter than OrElse, so this is true when the member does not yet have a
                ' system-defined nutrition-education row, or when the clinic's food benefit
                ' issuance type exists and is disabled.
                If appointmentFilters IsNot Nothing AndAlso Not appointmentFilters.ToList.Any(Function(_AT) _AT.SelectedIndividual.ID = individual.ID AndAlso _AT.SelectedAppointmentType.IsSystemDefined AndAlso _AT.SelectedAppointmentType.Name.ToLower() = AppointmentModule.SystemDefiniedAppointmentType.NutritionEducationIndividual.StringValue().ToLower()) OrElse fbiAppointmentType IsNot Nothing AndAlso Not fbiAppointmentType.IsEnabled Then
                    ' A suggested row is added only for members this flag marks as needing the
                    ' individual nutrition-education visit, even when the condition above holds.
                    If individual.IsIndividualNeedsNutritionEducationIndividualAppointment Then
                        Dim filter As New AppointmentTypeSearchFilter(m_Clinic)
                        filter.FamilyWICID = Me.SelectedFamily.WicId
                        filter.SelectedIndividual = individual
                        filter.IsSystemSuggested = True
                        filter.IsSystemSuggestedNutritionEducationIndividual = True
                        ' First throws if the clinic's type list for the filter has no
                        ' system-defined type.
                        filter.SelectedAppointmentType = filter.AppointmentTypes.First(Function(_AT) _AT.IsSystemDefined)
                        appointmentFilters.Add(filter)

                    End If

                End If
            Next

            ' Order By is a stable sort, so members who share a first name keep the individual-ID
            ' order from the earlier query, with nutrition-education rows after them. This line
            ' and the existing-row Any check in the living-members loop above dereference
            ' SelectedIndividual, so a row with no individual throws here.
            Me.FamilyAppointments = New ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter)( _
                    From _A In appointmentFilters
                    Order By _A.SelectedIndividual.FirstName)

            ' An empty result still leaves one blank row, so the grid always has a row to edit
            ' once a family is loaded.
            If Not m_FamilyAppointments.Count > 0 Then
                Me.AddAppointment()

            End If
            ' This sets the backing field so the setter's loop does not overwrite each row's
            ' IsSelected. The change is announced by the RaisePropertyChanged at the end of this Sub.
            Me.m_AreAllAppointmentsSelected = True
        Else
            ' No family means no rows. The notifications below still run, so the view clears its
            ' grid.
            Me.FamilyAppointments = Nothing
        End If
        RaisePropertyChanged("AreAllAppointmentsSelected", "IsFamilySelected")
        ' Raised on both branches, after the collection and flags are final.
        RaiseEvent AppointmentGridLoaded()

    End Sub

    Private Sub SearchFamily()

        ' Clearing first means a failed or blank lookup never leaves the previous family's rows on
        ' screen.
        Me.FamilyAppointments = Nothing
        Me.SelectedFamily = Nothing
        ' A blank WicID skips the lookup and opens the search screen instead.
        If String.IsNullOrWhiteSpace(Me.WicID) Then

            RaiseEvent ShowSearchFamily()
            Return
        End If
        SelectedFamily = Tormevo.Model.Family.GetFamily(WicID)

        If Me.SelectedFamily IsNot Nothing Then
            LoadAppointments()
        Else

            ' A WicID that matches no family also falls back to the search screen.
            RaiseEvent ShowSearchFamily()
        End If

    End Sub

    ''' <summary>
    ''' The event payload is not used; the state is read from the rows. Only the backing field is
    ''' written, because the setter would push the value back onto every row.
    ''' </summary>
    Private Sub OnAppointmentTypeFilterValueChanged(ByVal Param As Object)
        If Me.IsFamilySelected() Then
            If Me.FamilyAppointments IsNot Nothing AndAlso Me.FamilyAppointments.Any(Function(_F As AppointmentTypeSearchFilter) Not _F.IsSelected) Then
                'At least one Appointment is not checked

                If Me.AreAllAppointmentsSelected Then
                    Me.m_AreAllAppointmentsSelected = False
                    RaisePropertyChanged("AreAllAppointmentsSelected")
                End If

            ElseIf Not Me.AreAllAppointmentsSelected Then
                Me.m_AreAllAppointmentsSelected = True
                RaisePropertyChanged("AreAllAppointmentsSelected")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Entry point for a family picked on another screen. A Nothing family makes LoadAppointments
    ''' clear the rows.
    ''' </summary>
    Protected Friend Sub OnFamilySelected(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
        SelectedFamily = e.SelectedFamily
        LoadAppointments()
    End Sub
    Private Sub AddParticipant()
        If (Me.SelectedFamily IsNot Nothing) Then
            RaiseEvent ShowAddParticipant(Me.SelectedFamily)
        End If
    End Sub

    Private Sub RemoveAppointment(appointment As AppointmentTypeSearchFilter)
        ' IndexOf returns -1 when the row is not in the collection, and then nothing is removed or
        ' announced.
        Dim appointmentIndex As Integer = Me.FamilyAppointments.IndexOf(appointment)
        If (appointmentIndex >= 0) Then
            Me.FamilyAppointments.RemoveAt(appointmentIndex)
            ' Removing an unselected row can leave only selected rows, so the select-all flag is
            ' worked out again.
            Me.OnFamilyAppointmentSelectionChanged()
            Me.RaisePropertyChanged("FamilyAppointments")
        End If
    End Sub
    Private Sub AddAppointment()
        If (Me.SelectedFamily IsNot Nothing) Then
            If (Me.FamilyAppointments Is Nothing) Then
                ' Creating the collection here lets a row be added before LoadAppointments has
                ' built one.
                Me.FamilyAppointments = New ThreadSafeObservableCollection(Of AppointmentTypeSearchFilter)()
            End If
            Dim filter As New AppointmentTypeSearchFilter(m_Clinic)
            ' The new row is blank apart from the clinic and the family's WicId. The individual,
            ' type and time are filled in by the user, and Validate checks them.
            filter.FamilyWICID = Me.SelectedFamily.WicId
            Me.FamilyAppointments.Add(filter)
            Me.OnFamilyAppointmentSelectionChanged()
            Me.RaisePropertyChanged("FamilyAppointments")
        End If
    End Sub
    Private Sub OnFamilyAppointmentSelectionChanged()
        'Check to see if any appointments are deselected
        Me.m_AreAllAppointmentsSelected = (Me.FamilyAppointments.Where(Function(e) e.IsSelected).Count() = Me.FamilyAppointments.Count())
        Me.RaisePropertyChanged("AreAllAppointmentsSelected")
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from the family's current data. Because LoadAppointments replaces the
    ''' collection, any edits the user made to the existing rows are dropped.
    ''' </summary>
    Protected Friend Sub ReloadFamily()
        If (Me.SelectedFamily IsNot Nothing) Then
            Me.LoadAppointments()
        End If
    End Sub

#End Region

End Class
