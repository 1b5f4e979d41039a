' Flattens one pending-list entry into display-ready values. The constructor stores the entry and
' then fills every property by loading the linked appointment, its individual and that
' individual's family. The object is therefore complete once constructed. Assigning PendingList or
' any other property later only overwrites a stored value and recomputes nothing. Appointment has
' no setter and is filled only during that population.
Imports Tormevo.Model


Public Class PendingListItemDetails
    Private m_FullName As String
    Private m_Category As String
    Private m_ParticipantID As String
    Private m_WicID As String
    Private m_DateAppointmentRequested As Date
    Private m_TimeRemaining As Integer
    Private m_SlotType As String
    Private m_ID As Integer
    Private m_Appointment As Model.Appointment
    Private m_PendingList As PendingList
    Private m_FamilyName As String
    Private m_SpecialNeedsInfo As String
    Private m_AppointmentDate As Date

    Public Property PendingList As PendingList
        Get
            Return m_PendingList
        End Get
        Set(value As PendingList)
            m_PendingList = value
        End Set
    End Property

    Public ReadOnly Property Appointment As Model.Appointment
        Get
            Return m_Appointment
        End Get
    End Property
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property
    Public Property FullName As String
        Get
            Return m_FullName
        End Get
        Set(value As String)
            m_FullName = value
        End Set
    End Property
    Public Property Category As String
        Get
            Return m_Category
        End Get
        Set(value As String)
            m_Category = value
        End Set
    End Property
    Public Property WicID As String
        Get
            Return m_WicID
        End Get
        Set(value As String)
            m_WicID = value
        End Set
    End Property
    Public Property ParticipantID As String
        Get
            Return m_ParticipantID
        End Get
        Set(value As String)
            m_ParticipantID = value
        End Set
    End Property
    Public Property DateAppointmentRequested As Date
        Get
            Return m_DateAppointmentRequested
        End Get
        Set(value As Date)
            m_DateAppointmentRequested = value
        End Set
    End Property
    Public Property TimeRemaining As Integer
        Get
            Return m_TimeRemaining
        End Get
        Set(value As Integer)
            m_TimeRemaining = value
        End Set
    End Property
    Public Property SlotType As String
        Get
            Return m_SlotType
        End Get
        Set(value As String)
            m_SlotType = value
        End Set
    End Property

    Public Property FamilyName() As String
        Get
            Return m_FamilyName
        End Get
        Set(ByVal value As String)
            m_FamilyName = value
        End Set
    End Property

    Public Property AppointmentDate As Date
        Get
            Return m_AppointmentDate
        End Get
        Set(value As Date)
            m_AppointmentDate = value
        End Set
    End Property

    Public Property SpecialNeedsInfo() As String
        Get
            Return m_SpecialNeedsInfo
        End Get
        Set(ByVal value As String)
            m_SpecialNeedsInfo = value
        End Set
    End Property

    ''' <summary>
    ''' The list must not be Nothing, because population reads its ID, AppointmentID and DateAdded
    ''' straight away.
    ''' </summary>
    Public Sub New(List As PendingList)
        m_PendingList = List
        PopulatePendingList()
    End Sub

    ''' <summary>
    ''' Populate properties from Pending List
    ''' </summary>
    Private Sub PopulatePendingList()
        If m_Appointment Is Nothing Then
            m_Appointment = New Model.Appointment
        End If

        ID = m_PendingList.ID
        ' Later lines dereference Individual, Family and ParentGuardian1 without checks, so each
        ' must be present on the loaded appointment or construction ends in a
        ' NullReferenceException.
        m_Appointment = AppointmentModule.GetAppointmentByID(m_PendingList.AppointmentID)
        Dim ind As Individual
        ind = m_Appointment.Individual

        Dim fam As Family
        fam = m_Appointment.Individual.Family

        WicID = fam.WicId
        ' FamilyName holds the first parent or guardian's full name, not a separate surname field.
        FamilyName = fam.ParentGuardian1.FullName
        ParticipantID = m_Appointment.Individual.ParticipantID
        FullName = m_Appointment.Individual.FullName
        Category = ind.GetWICCategory().ToString
        DateAppointmentRequested = m_PendingList.DateAdded
        AppointmentDate = m_Appointment.ScheduledDate
        ' The deadline is the date the entry was added plus the individual's allowed days, and the
        ' result counts days from today to that deadline. For example, an entry added 10 days ago
        ' with a 30-day allowance gives 20.
        TimeRemaining = DateDiff(DateInterval.Day, TormevoDate.Today.Date, m_PendingList.DateAdded.AddDays(AppointmentModule.GetDaysRemaining(ind)))
        ' Overdue entries come out negative, for example added 40 days ago with a 30-day allowance
        ' gives -10, so they are clamped to show 0.
        If TimeRemaining < 0 Then
            TimeRemaining = 0
        End If
        SlotType = m_Appointment.AppointmentType.Name

        ' Starts empty so that an individual with no special need, or an ID of zero or below,
        ' shows a blank value.
        m_SpecialNeedsInfo = String.Empty
        If ind.lkSpecialNeedID.HasValue Then
            If ind.lkSpecialNeedID.Value > 0 Then
                ' Single requires exactly one configured special need with this ID. If none or
                ' several match, it throws InvalidOperationException.
                m_SpecialNeedsInfo = (From x In Configuration.Current.SpecialNeeds Where x.ID = ind.lkSpecialNeedID.Value).Single.Name
            End If
        End If
    End Sub
End Class
