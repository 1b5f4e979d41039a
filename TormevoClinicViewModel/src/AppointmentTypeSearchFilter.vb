''' <summary>
''' One row of the availability search's appointment-type list: who the appointment is for, which
''' type, how long and how many. Each change is announced with AppointmentTypeFilterValueChanged so
''' the search panel revalidates.
''' </summary>
Public Class AppointmentTypeSearchFilter
    Inherits ViewModelBase

    ''' <summary>
    ''' Holds one row of an appointment availability search: an individual, a type taken from the
    ''' clinic's enabled types, a length taken from the steps that type allows, and a count.
    ''' ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic fills the type list, then assigns
    ''' SelectedAppointmentType, whose setter rebuilds the length list and picks the type's default
    ''' length. The setters for the selections, the count and IsSelected publish
    ''' AppointmentTypeFilterValueChanged through ValueChanged, while SpecialNeedsInfo publishes
    ''' UpdateIndiviualSpecialNeedsInfo instead. The constructors assign the individual, the count
    ''' and the time straight to their fields, so setting those three raises no event.
    ''' </summary>
    Private m_Clinic As Model.Clinic
    Private m_AppointmentTypes As List(Of AppointmentType)
    Private m_AppointmentTimes As List(Of AppointmentTime)
    Private m_SelectedAppointmentType As AppointmentType
    Private m_SelectedAppointmentTime As AppointmentTime
    Private m_SelectedIndividual As Model.Individual
    ''' <summary>
    ''' A new row starts at one appointment.
    ''' </summary>
    Private m_NumberOfAppointments As Integer? = 1
    Private m_IsSelected As Boolean = True
    Private m_IsSystemSuggestedNutritionEducationIndividual As Boolean
    Private m_SpecialNeedsInfo As String

    ''' <summary>A blank row over the clinic's enabled types (Nothing: the current clinic).</summary>
    Public Sub New(Clinic As Model.Clinic)
        ' No type is selected yet, so the reload ends by assigning Nothing to
        ' SelectedAppointmentType. That leaves AppointmentTimes empty and publishes a change event
        ' during construction.
        ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(Clinic)
    End Sub

    ''' <summary>A row for the individual, with the type preselected at its default length.</summary>
    Public Sub New(Individual As Model.Individual, AppointmentTypeID As Integer, Clinic As Model.Clinic)
        Me.New(Clinic)
        m_SelectedIndividual = Individual
        ' An ID that is not among the clinic's enabled types gives Nothing, which leaves the row
        ' blank.
        SelectedAppointmentType = m_AppointmentTypes.FirstOrDefault(Function(_AT) _AT.ID = AppointmentTypeID)
    End Sub

    Public Sub New(IsHighRisk As Boolean, NumberOfAppointments As Integer, SelectedAppointmentTime As AppointmentTime, AppointmentTypeID As Integer, Individual As Model.Individual, Clinic As Model.Clinic)
        Me.New(Individual, AppointmentTypeID, Clinic)
        Me.IsHighRisk = IsHighRisk
        m_NumberOfAppointments = NumberOfAppointments
        ' The time is matched by TimeValue against the lengths just built for the type. A length
        ' the type does not offer leaves the selection Nothing rather than the default.
        If SelectedAppointmentTime IsNot Nothing Then m_SelectedAppointmentTime = m_AppointmentTimes.FirstOrDefault(Function(_T) _T.TimeValue = SelectedAppointmentTime.TimeValue)
    End Sub

    Public Property IsHighRisk As Boolean
    Public Property IsSystemSuggested As Boolean
    Public Property FamilyWICID As String

    ''' <summary>Limits the types offered to the nutrition education subtypes.</summary>
    Public Property IsSystemSuggestedNutritionEducationIndividual As Boolean
        Get
            Return m_IsSystemSuggestedNutritionEducationIndividual
        End Get
        Set(value As Boolean)
            m_IsSystemSuggestedNutritionEducationIndividual = value
            ' The reload applies the filter at once. The selected type survives only if it is a
            ' nutrition education subtype.
            ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(m_Clinic)
        End Set
    End Property

    Public ReadOnly Property AppointmentTypes As List(Of AppointmentType)
        Get
            Return m_AppointmentTypes
        End Get
    End Property

    ''' <summary>The lengths the selected type allows: MinDuration to MaxDuration in IncreamentalDuration steps.</summary>
    Public ReadOnly Property AppointmentTimes As List(Of AppointmentTime)
        Get
            Return m_AppointmentTimes
        End Get
    End Property

    Public Property SelectedAppointmentType As AppointmentType
        Get
            Return m_SelectedAppointmentType
        End Get
        Set(value As AppointmentType)
            m_SelectedAppointmentType = value
            m_AppointmentTimes = New List(Of AppointmentTime)()
            ' A step of zero or less yields no lengths, because the loop would otherwise never
            ' end.
            If value IsNot Nothing AndAlso value.IncreamentalDuration > 0 Then
                ' For MinDuration 15, MaxDuration 60 and step 15, the loop adds 15, 30, 45 and 60
                ' with IDs 1 to 4. A MinDuration above MaxDuration adds none.
                Dim minutes As Integer = value.MinDuration
                While minutes <= value.MaxDuration
                    m_AppointmentTimes.Add(New AppointmentTime() With {.ID = m_AppointmentTimes.Count + 1, .Name = minutes.ToString(), .TimeValue = minutes})
                    minutes += value.IncreamentalDuration
                End While
            End If
            ' A DefaultTime off the step grid, such as 20 in the 15-minute example, leaves no
            ' length selected.
            m_SelectedAppointmentTime = If(value Is Nothing, Nothing, m_AppointmentTimes.FirstOrDefault(Function(_T) _T.TimeValue = value.DefaultTime))
            RaisePropertyChanged(NameOf(SelectedAppointmentType), NameOf(AppointmentTimes), NameOf(SelectedAppointmentTime))
            ValueChanged()
        End Set
    End Property

    Public Property SelectedAppointmentTime As AppointmentTime
        Get
            Return m_SelectedAppointmentTime
        End Get
        Set(value As AppointmentTime)
            m_SelectedAppointmentTime = value
            RaisePropertyChanged(NameOf(SelectedAppointmentTime))
            ValueChanged()
        End Set
    End Property

    Public Property SelectedIndividual As Model.Individual
        Get
            Return m_SelectedIndividual
        End Get
        Set(value As Model.Individual)
            m_SelectedIndividual = value
            RaisePropertyChanged(NameOf(SelectedIndividual))
            ValueChanged()
        End Set
    End Property

    Public Property NumberOfAppointments As Integer?
        Get
            Return m_NumberOfAppointments
        End Get
        Set(value As Integer?)
            m_NumberOfAppointments = value
            RaisePropertyChanged(NameOf(NumberOfAppointments))
            ValueChanged()
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
            RaisePropertyChanged(NameOf(IsSelected))
            ValueChanged()
        End Set
    End Property

    Public Property SpecialNeedsInfo As String
        Get
            Return m_SpecialNeedsInfo
        End Get
        Set(value As String)
            m_SpecialNeedsInfo = value
            RaisePropertyChanged(NameOf(SpecialNeedsInfo))
            ' This uses its own event rather than ValueChanged, so
            ' AppointmentTypeFilterValueChanged is not published for special needs text.
            EventAggregatorService.EventService.GetEvent(Of AppointmentAvailabilitySearch.UpdateIndiviualSpecialNeedsInfo).Publish(Nothing)
        End Set
    End Property

    ''' <summary>Offers the enabled types of another clinic, keeping the selected type where that clinic has it.</summary>
    Public Sub ReloadAppointmentTypeSearchFilterOptionsForDifferentClinic(Clinic As Model.Clinic)
        ' Nothing falls back to the current clinic. The clinic is kept so the nutrition education
        ' setter can reload the same one.
        m_Clinic = If(Clinic, Model.Clinic.Current)
        ' The ID is captured before the list is replaced, because the new list holds new wrapper
        ' objects and can only be matched by ID.
        Dim selectedID As Integer? = If(m_SelectedAppointmentType Is Nothing, CType(Nothing, Integer?), m_SelectedAppointmentType.ID)
        m_AppointmentTypes = If(m_Clinic Is Nothing OrElse m_Clinic.AppointmentTypes Is Nothing, New List(Of Model.AppointmentType)(), m_Clinic.AppointmentTypes).
            Where(Function(_AT) _AT.IsEnabled AndAlso (Not m_IsSystemSuggestedNutritionEducationIndividual OrElse _AT.IsNutritionEducationSubType)).
            OrderBy(Function(_AT) _AT.DisplayOrder).Select(Function(_AT) New AppointmentType(_AT)).ToList()
        RaisePropertyChanged(NameOf(AppointmentTypes))
        ' Assigning through the setter rebuilds the lengths. Even a kept type therefore returns to
        ' its default length and publishes a change event.
        SelectedAppointmentType = m_AppointmentTypes.FirstOrDefault(Function(_AT) selectedID.HasValue AndAlso _AT.ID = selectedID.Value)
    End Sub

    Private Sub ValueChanged()
        ' The event is published with Nothing as its payload.
        EventAggregatorService.EventService.GetEvent(Of AppointmentAvailabilitySearch.AppointmentTypeFilterValueChanged).Publish(Nothing)
    End Sub

End Class
