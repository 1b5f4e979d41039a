' Builds a read-only display summary of one family in a single constructor pass, turning a Family,
' a display name and an optional individual ID into ready-to-show strings and lists. Everything is
' computed in the WicSearchDetails constructor, and every property afterwards only returns the
' stored result. The constructor fills the two small row classes below, one for each family member
' and one for each individual with a scheduled appointment. The Family passed in is shared rather
' than copied, and the constructor may change its IssuanceDay.
Imports Tormevo.Framework
Imports Tormevo.Framework.ExtensionMethods
Imports Tormevo.Model
Imports System.Data.Entity
Imports Microsoft.VisualBasic
Imports Tormevo.Common.WebServices

''' <summary>
''' When the Family passed in is Nothing, every string stays empty, every list stays empty and the
''' duplicate-name list stays Nothing.
''' </summary>
Public Class WicSearchDetails
#Region "Private Variables"
    Private m_Family As Family
    Private m_Appointments As New List(Of WicSearchDetailsFamilyAppointments)
    Private m_Name As String
    Private m_SSN As String = String.Empty
    Private m_FamilyMemebers As New List(Of WicSearchDetailsFamilyMember)
    Private m_TelePhoneNumbers As New List(Of Phone)
    Private m_ParentGuardian1Name As String = String.Empty
    Private m_ParentGuardian2Name As String = String.Empty
    Private m_CareTakerName As String = String.Empty
    Private m_FamilyIssuanceDay As String = String.Empty
    Private m_NextPickupDate As String = String.Empty
    Private m_MailingAddress As String = String.Empty
    Private m_ShowDuplicateIndividuals As Boolean = False
    ''' <summary>
    ''' Left as Nothing unless at least one duplicate link is found, so callers of
    ''' DuplicateIndividuals must handle Nothing.
    ''' </summary>
    Private m_DuplicateIndividualNames As List(Of String)

#End Region

#Region "Constructor"
    Public Sub New(ByVal Family As Family, ByVal Name As String, ByVal IndividualID As Integer)
        m_Family = Family
        m_Name = Name

        If m_Family IsNot Nothing Then

            Dim _Appointments = m_Family.GetScheduledAppointmentsForIndividuals()


            If _Appointments IsNot Nothing AndAlso _Appointments.Count > 0 Then
                Dim _ScheduledDateString As String = String.Empty
                For Each _Ind As Individual In Family.AllIndividuals
                    Dim _IndID = _Ind.ID
                    _ScheduledDateString = String.Empty
                    ' Picks each individual's earliest scheduled appointment, so each individual
                    ' gets at most one row and individuals without appointments get none.
                    Dim _CurrentAppt = (From _A In _Appointments Where _A.IndividualID = _IndID Order By _A.ScheduledDate).FirstOrDefault
                    If _CurrentAppt IsNot Nothing Then
                        ' Only a ScheduledDate exactly equal to today's date value shows the word
                        ' "TODAY"; any other date is shown in general date format.
                        If _CurrentAppt.ScheduledDate = TormevoDate.Today.Date Then
                            _ScheduledDateString = "TODAY"
                        Else
                            _ScheduledDateString = FormatDateTime(_CurrentAppt.ScheduledDate, DateFormat.GeneralDate).ToString
                        End If
                        m_Appointments.Add(New WicSearchDetailsFamilyAppointments(_Ind.FullName, _CurrentAppt.AppointmentType.Name, _ScheduledDateString, _CurrentAppt.ScheduledStartTime.StringValue))
                    End If
                Next
            End If

            For Each _Ind As Individual In Family.AllIndividuals
                ' Adds one row per individual, in the order of AllIndividuals, whether or not that
                ' individual has an appointment.
                m_FamilyMemebers.Add(New WicSearchDetailsFamilyMember(_Ind.ID, _Ind.GetWICCategory.ToString, _Ind.FullName, _Ind.lkSpecialNeedID))
            Next

            ' Copies the phone references into this object's own list, so adding to or removing
            ' from TelephoneNumbers does not change the family's Telephones collection.
            For Each _Phone In m_Family.Telephones
                m_TelePhoneNumbers.Add(_Phone)
            Next

            If m_Family.ParentGuardian1 IsNot Nothing Then m_ParentGuardian1Name = Individual.FormatName(m_Family.ParentGuardian1.FirstName, m_Family.ParentGuardian1.MiddleName, m_Family.ParentGuardian1.LastName)
            If m_Family.ParentGuardian2 IsNot Nothing Then m_ParentGuardian2Name = Individual.FormatName(m_Family.ParentGuardian2.FirstName, m_Family.ParentGuardian2.MiddleName, m_Family.ParentGuardian2.LastName)
            If m_Family.CareTaker IsNot Nothing Then m_CareTakerName = Individual.FormatName(m_Family.CareTaker.FirstName, m_Family.CareTaker.MiddleName, m_Family.CareTaker.LastName)

            ' Writes the capped value back to the shared Family object, so the caller sees the
            ' change. A null IssuanceDay compares as not greater than 28 and is left unchanged.
            If m_Family.IssuanceDay > 28 Then
                m_Family.IssuanceDay = 28
            End If

            If m_Family.IssuanceDay IsNot Nothing Then
                ' Adds an English ordinal suffix, so 1 and 21 end in "st", 2 and 22 in "nd", 3 and
                ' 23 in "rd", and everything else in "th" (12 becomes "12th", 22 becomes "22nd").
                If m_Family.IssuanceDay = 1 OrElse m_Family.IssuanceDay = 21 OrElse m_Family.IssuanceDay = 31 Then
                    m_FamilyIssuanceDay = m_Family.IssuanceDay.ToString & "st"
                ElseIf m_Family.IssuanceDay = 2 OrElse m_Family.IssuanceDay = 22 Then
                    m_FamilyIssuanceDay = m_Family.IssuanceDay.ToString & "nd"
                ElseIf m_Family.IssuanceDay = 3 OrElse m_Family.IssuanceDay = 23 Then
                    m_FamilyIssuanceDay = m_Family.IssuanceDay.ToString & "rd"
                Else
                    m_FamilyIssuanceDay = m_Family.IssuanceDay.ToString & "th"
                End If
            End If

            If m_Family.IssuanceDay IsNot Nothing Then
                ' The next pickup is only computed when there is both an issuance day and a last
                ' food use date later than Date.MinValue; otherwise NextPickupDate stays empty.
                Dim _LastFoodDate As Date? = m_Family.GetFoodLastUseDateForFamily()
                If _LastFoodDate IsNot Nothing AndAlso _LastFoodDate > Date.MinValue Then
                    ' Moving to the day after the last use picks the month. A last use on January
                    ' 31 gives February 1, so with issuance day 15 the text becomes "2/15/"
                    ' followed by that year.
                    _LastFoodDate = DateAdd(DateInterval.Day, 1, _LastFoodDate.Value)
                    Dim _Month As Integer = Month(_LastFoodDate.Value)
                    Dim _Year As Integer = Year(_LastFoodDate.Value)
                    Dim _Day As Integer = m_Family.IssuanceDay.Value
                    m_NextPickupDate = _Month & "/" & _Day & "/" & _Year
                    ' If the month/day/year text is not a valid date, the day is capped at the
                    ' length of its month, with February always capped at 28. For example, month 4
                    ' with day 31 becomes 4/30, and the text is rebuilt.
                    If IsDate(m_NextPickupDate) = False Then
                        Select Case _Month
                            Case 1
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 2
                                If _Day > 28 Then
                                    _Day = 28
                                End If
                            Case 3
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 4
                                If _Day > 30 Then
                                    _Day = 30
                                End If
                            Case 5
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 6
                                If _Day > 30 Then
                                    _Day = 30
                                End If
                            Case 7
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 8
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 9
                                If _Day > 30 Then
                                    _Day = 30
                                End If
                            Case 10
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                            Case 11
                                If _Day > 30 Then
                                    _Day = 30
                                End If
                            Case 12
                                If _Day > 31 Then
                                    _Day = 31
                                End If
                        End Select

                        m_NextPickupDate = _Month & "/" & _Day & "/" & _Year

                    End If

                End If
            End If

            ' Uses the mailing address first, then the physical address, and leaves the text empty
            ' when the family has neither.
            If m_Family.MailingAddress Is Nothing Then
                If m_Family.PhysicalAddress Is Nothing Then
                    m_MailingAddress = String.Empty
                Else
                    m_MailingAddress = m_Family.PhysicalAddress.GetFullAddress
                End If
            Else
                m_MailingAddress = m_Family.MailingAddress.GetFullAddress
            End If

            If IndividualID > 0 Then

                ' SingleOrDefault throws if two individuals share the ID. If no individual
                ' matches, SSN stays empty and no duplicate lookup is done.
                Dim _Individual = m_Family.AllIndividuals.Where(Function(_Ind) _Ind.ID = IndividualID).SingleOrDefault

                If _Individual IsNot Nothing Then
                    m_SSN = _Individual.SSN

                    ' Duplicate names are only gathered when the system configuration allows
                    ' duplicate linking and the individual has at least one link.
                    If SystemConfiguration.Current.AllowDuplicateIndividualLinking Then
                        Dim _dupls As List(Of DuplicateIndividualLink) = DuplicateIndividualLink.GetDuplicateIndividualLinksByIndividualID(IndividualID, True)
                        If _dupls IsNot Nothing AndAlso _dupls.Count > 0 Then
                            m_ShowDuplicateIndividuals = True
                            ' A link whose DuplicateIndividual is not loaded has it fetched here;
                            ' every link then adds its name.
                            _dupls.ForEach(Sub(x)
                                               If x.DuplicateIndividual Is Nothing Then
                                                   x.DuplicateIndividual = DuplicateIndividualLink.GetIndividualByID(x.DuplicateIndividualID)
                                               End If
                                               If m_DuplicateIndividualNames Is Nothing Then m_DuplicateIndividualNames = New List(Of String)
                                               m_DuplicateIndividualNames.Add(x.DuplicateIndividual.FullName)
                                           End Sub)
                        End If
                    End If


                End If
            Else
                ' With no positive individual ID, the SSN shown is the first parent or guardian's,
                ' and it stays empty when there is none.
                If Family.ParentGuardian1 IsNot Nothing Then m_SSN = Family.ParentGuardian1.SSN
            End If

        End If

    End Sub

#End Region

#Region "Public Properties"
    Public ReadOnly Property SSN As String
        Get
            Return m_SSN
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other properties, this one reads the Family directly, so it throws when the
    ''' constructor was given Nothing.
    ''' </summary>
    Public ReadOnly Property FamilyID As String
        Get
            Return m_Family.WicId
        End Get
    End Property

    Public ReadOnly Property ParentGuardian1Name As String
        Get
            Return m_ParentGuardian1Name
        End Get
    End Property

    Public ReadOnly Property ParentGuardian2Name As String
        Get
            Return m_ParentGuardian2Name
        End Get
    End Property

    Public ReadOnly Property CareTakerName As String
        Get
            Return m_CareTakerName
        End Get
    End Property

    Public ReadOnly Property FamilyIssuanceDay As String
        Get
            Return m_FamilyIssuanceDay
        End Get
    End Property

    Public ReadOnly Property NextPickupDate As String
        Get
            Return m_NextPickupDate
        End Get
    End Property

    Public ReadOnly Property MailingAddress As String
        Get
            Return m_MailingAddress
        End Get
    End Property

    Public ReadOnly Property TelephoneNumbers As List(Of Phone)
        Get
            Return m_TelePhoneNumbers
        End Get
    End Property

    Public ReadOnly Property FamilyMembers As List(Of WicSearchDetailsFamilyMember)
        Get
            Return m_FamilyMemebers
        End Get
    End Property

    Public ReadOnly Property FamilyAppointments As List(Of WicSearchDetailsFamilyAppointments)
        Get
            Return m_Appointments
        End Get
    End Property

    Public ReadOnly Property DuplicateIndividuals As List(Of String)
        Get
            Return m_DuplicateIndividualNames
        End Get
    End Property

    Public ReadOnly Property ShowDuplicateIndividuals As Boolean
        Get
            Return m_ShowDuplicateIndividuals
        End Get
    End Property


#End Region


End Class

''' <summary>
''' One display row per family member, holding the individual's ID, category text, full name and an
''' optional special-needs suffix.
''' </summary>
Public Class WicSearchDetailsFamilyMember

#Region "Private Variables"

    Private m_ID As Integer
    Private m_Name As String
    Private m_Category As String
    ''' <summary>
    ''' Stays Nothing when the member has no special need, so callers appending it to the name get
    ''' no suffix.
    ''' </summary>
    Private m_SpecialNeedsInfo As String

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The only settable member; the others are fixed by the constructor.
    ''' </summary>
    Public Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(value As Integer)
            m_ID = value
        End Set
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_Name
        End Get
    End Property

    Public ReadOnly Property Category As String
        Get
            Return m_Category
        End Get
    End Property

    Public ReadOnly Property SpecialNeedsInfo As String
        Get
            Return m_SpecialNeedsInfo
        End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal ID As Integer, ByVal Category As String, ByVal Name As String, ByVal SpecialNeedInfoID As Integer?)

        m_ID = ID
        m_Name = Name
        m_Category = Category

        ' Only a present, positive ID is looked up; a null ID, zero or a negative ID leaves the
        ' suffix unset.
        If SpecialNeedInfoID IsNot Nothing AndAlso SpecialNeedInfoID.Value > 0 Then
            ' Single throws unless exactly one configured special need has this ID. The result
            ' reads as space, hyphen, two spaces, then the need's name in double quotes, ready to
            ' append after a name.
            m_SpecialNeedsInfo = " -  " & Chr(34) & Configuration.Current.SpecialNeeds.Where(Function(x) x.ID = SpecialNeedInfoID.Value).Single.Name & Chr(34)
        End If

    End Sub

#End Region

End Class

''' <summary>
''' One display row for an individual's earliest scheduled appointment. Every value arrives already
''' formatted as text, so no date or time handling happens here.
''' </summary>
Public Class WicSearchDetailsFamilyAppointments

#Region "Private Variables"

    Private m_IndividualName As String
    Private m_AppointmentType As String
    ''' <summary>
    ''' Holds either the word "TODAY" or the general-format date string built by WicSearchDetails.
    ''' </summary>
    Private m_AppointmentDate As String
    Private m_AppointmentTime As String

#End Region

#Region "Public Properties"

    Public ReadOnly Property IndividualName As String
        Get
            Return m_IndividualName
        End Get
    End Property

    Public ReadOnly Property AppointmentType As String
        Get
            Return m_AppointmentType
        End Get
    End Property

    Public ReadOnly Property AppointmentDate As String
        Get
            Return m_AppointmentDate
        End Get
    End Property

    Public ReadOnly Property AppointmentTime As String
        Get
            Return m_AppointmentTime
        End Get
    End Property

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the four strings exactly as given, with no checking or formatting.
    ''' </summary>
    Public Sub New(ByVal IndividualName As String, ByVal AppointmentType As String, ByVal AppointmentDate As String, ByVal AppointmentTime As String)

        m_IndividualName = IndividualName
        m_AppointmentType = AppointmentType
        m_AppointmentDate = AppointmentDate
        m_AppointmentTime = AppointmentTime

    End Sub

#End Region

End Class
