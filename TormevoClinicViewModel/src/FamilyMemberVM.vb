' Wraps one Individual as a bindable family-member view model. Display values come from two
' places: header details (status, certification, risk, issuance, next appointment) and the
' individual itself (category, gender, age, family ID). Both are copied into private fields when
' the object is built. The constructor rejects a null individual and then calls Initialize, which
' fills the header fields first and the individual-derived fields after. Most getters read these
' cached fields, so they stay unchanged until UpdateProperties rebuilds them or
' UpdateIndividualsFoodIssuanceStatus replaces the issuance data. CustomGridItem is a separate
' three-string row holder.
Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.Framework
Imports Tormevo.Model


Public Class FamilyMemberVM
    Inherits ViewModelBase

    ' data members
    Private m_IsEnabled As Boolean = True
    ''' <summary>
    ''' Set only in the constructor, which throws on Nothing, so the getters below dereference it
    ''' without checks.
    ''' </summary>
    Private m_Individual As Individual
    ''' <summary>
    ''' Fields here through m_NextAppointment (except the gender, age, category and family ID
    ''' fields) are copied from IndividualHeaderDetails in GetParticipantHeaderInformation.
    ''' </summary>
    Private m_IsHighRisk As Boolean
    Private m_IsCertified As Boolean
    Private m_Gender As String
    Private m_GenderImageResource As String
    Private m_Age As String
    Private m_Category As String
    Private m_Status As String
    Private m_FamilyID As String
    Private m_ParticipantCertificationPeriod As String
    Private m_ParticipantCertificationStartDate As DateTime?
    Private m_ParticipantCertificationEndDate As DateTime?
    ''' <summary>
    ''' Protected, so a derived class can change it directly without raising ParticipantPageIsDirty.
    ''' </summary>
    Protected m_ParticipantPageIsDirty As Boolean
    Private m_NextFoodIssuanceDate As DateTime?
    Private m_NextAppointment As String

    ''' <summary>
    ''' Always replaced with a new collection rather than edited in place, so the month getters read
    ''' whatever list was last assigned.
    ''' </summary>
    Private m_IndividualsFutureIssuanceStatus As ObservableCollection(Of IndividualFutureIssuanceStatus)
    Private m_LinkedIndividuals As List(Of DuplicateIndividualLink)
    Private m_IndividualHeaderDetails As IndividualHeaderDetails

    Public Property IsEnabled As Boolean
        Get
            Return m_IsEnabled
        End Get
        Set(value As Boolean)
            m_IsEnabled = value
            RaisePropertyChanged("IsEnabled")
        End Set
    End Property

    ''' <summary>
    ''' The individual
    ''' </summary>
    Public ReadOnly Property Individual() As Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public ReadOnly Property ParticipantClinic As String
        Get
            ' Read from FamilyBannerVM rather than stored per member, so every member reports the
            ' value FamilyBannerVM holds at the time of the read.
            Return FamilyBannerVM.ClinicName
        End Get
    End Property

    ''' <summary>
    ''' The full name of the individual
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Name As String
        Get
            Return m_Individual.FullName
        End Get
    End Property

    Public ReadOnly Property ShortenedName As String
        Get
            Dim shortName As String
            ' Returns "" when the first parent/guardian has no last name. If the last names match
            ' case-insensitively (a null individual last name counts as ""), only the first name
            ' is used; otherwise first and last are joined. The result is cut to 15 characters
            ' plus "...". For example, "Alexandria Montgomery" (21 characters) becomes "Alexandria
            ' Mont...".
            If IsNothing(m_Individual.Family.ParentGuardian1.LastName) = False Then
                If m_Individual.Family.ParentGuardian1.LastName.ToLower = If(m_Individual.LastName, "").ToLower Then
                    shortName = m_Individual.FirstName
                    Return If(shortName.Length <= 15, shortName, shortName.Substring(0, 15) & "...")
                Else
                    shortName = $"{m_Individual.FirstName} {m_Individual.LastName}"
                    Return If(shortName.Length <= 15, shortName, shortName.Substring(0, 15) & "...")
                End If
            Else
                Return ""
            End If
        End Get
    End Property


    Public ReadOnly Property GenderImageResource As String
        Get
            Return m_GenderImageResource
        End Get
    End Property

    ''' <summary>
    ''' This read only property in the class is associated with UI
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Status As String
        Get
            Return m_Status
        End Get
    End Property

    Public ReadOnly Property StatusName As String
        Get
            ' Maps the cached status text, set from the header's Status, to its display name.
            Return Individual.GetWICStatusName(Me.Status)
        End Get
    End Property


    Public ReadOnly Property SSN As String
        Get
            Return m_Individual.SSN
        End Get
    End Property

    Public ReadOnly Property FosterCategory As String
        Get
            ' Yields "F" or Nothing, so a bound cell stays blank for non-foster individuals;
            ' RiskCategory below works the same way with "T".
            Return If(m_Individual.IsFosterChild = True, "F", Nothing)
        End Get
    End Property

    Public ReadOnly Property RiskCategory As String
        Get
            Return If(m_IsHighRisk = True, "T", Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Dirty flag status for the participant page
    ''' </summary>
    Public Property ParticipantPageIsDirty As Boolean
        Get
            Return m_ParticipantPageIsDirty
        End Get
        Set(ByVal value As Boolean)
            m_ParticipantPageIsDirty = value
            RaisePropertyChanged("ParticipantPageIsDirty")
        End Set
    End Property

    ''' <summary>
    ''' This read only property in the class is associated with UI
    ''' </summary>
    ''' <returns>String</returns>
    Public ReadOnly Property Category As String
        Get
            Return m_Category
        End Get
    End Property

    Public ReadOnly Property CategoryName As String
        Get
            ' Maps the category text cached by Initialize from GetWICCategory.
            Return Individual.GetWICCategoryName(Me.Category)
        End Get
    End Property




    ''' <summary>
    ''' ',ParticipantID' property is for individual WICID
    ''' </summary>
    ''' <returns>Returns string type of value </returns>
    Public ReadOnly Property ParticipantID() As String
        Get
            Return m_Individual.ParticipantID
        End Get
    End Property


    ''' <summary>
    ''' ',FamilyID' property is for family WicId
    ''' </summary>
    ''' <returns>Returns string type of value </returns>    
    Public ReadOnly Property FamilyID() As String
        Get
            Return m_FamilyID
        End Get
    End Property

    ''' <summary>
    ''' ',ParticipantAge' property is for the participant's age
    ''' </summary>
    ''' <returns>Returns string type of value </returns> 
    Public ReadOnly Property ParticipantAge() As String
        Get
            Return m_Age
        End Get
    End Property


    ''' <summary>
    ''' Formatted as a short date
    ''' </summary>
    Public ReadOnly Property ParticipantBirth() As String
        Get
            Return m_Individual.DateOfBirth.ToShortDateString
        End Get
    End Property

    ''' <summary>
    ''' ',ParticipantGender' property is for the participant's gender
    ''' </summary>
    ''' <returns>Returns string type of value </returns> 
    Public ReadOnly Property ParticipantGender() As String
        Get
            Return m_Gender
        End Get
    End Property

    Public ReadOnly Property ParticipantCertification() As String
        Get
            ' Based on the header's IsCertified flag, while ParticipantIsCertified below is based
            ' only on whether the certification period text is non-empty; the two come from
            ' different fields.
            Return If(m_IsCertified = True, "Certified", "Not Certified")
        End Get
    End Property

    Public ReadOnly Property ParticipantIsCertified As Boolean
        Get
            Return If(String.IsNullOrEmpty(m_ParticipantCertificationPeriod), False, True)
        End Get
    End Property

    Public ReadOnly Property ParticipantCertificationPeriod As String
        Get
            Return m_ParticipantCertificationPeriod
        End Get
    End Property

    Public ReadOnly Property IsParticipantAtHighRisk As Boolean
        Get
            Return m_IsHighRisk
        End Get
    End Property

    Public ReadOnly Property IsFosterChild As Boolean
        Get
            Return m_Individual.IsFosterChild
        End Get
    End Property

    ''' <summary>
    ''' True if the next food issuance date has a value. False if it does not.
    ''' </summary>
    Public ReadOnly Property IsNextFoodIssuanceDateAvailable() As Boolean
        Get
            Return m_NextFoodIssuanceDate.HasValue()
        End Get
    End Property

    ''' <summary>
    ''' True is a next appointment is scheduled, false if not.
    ''' </summary>
    Public ReadOnly Property IsNextAppointmentScheduled() As Boolean
        Get
            Return If(String.IsNullOrEmpty(m_NextAppointment), False, True)
        End Get
    End Property

    Public ReadOnly Property NextFoodIssuanceDate As DateTime?
        Get
            Return m_NextFoodIssuanceDate
        End Get
    End Property

    ''' <summary>
    ''' The issuance status for the individual at the date specified.
    ''' </summary>
    Public ReadOnly Property IndividualFoodIssuanceStatus() As String
        Get
            ' Builds up to three "Month - Status" lines joined by CRLF from the first three
            ' entries; later entries are ignored. With two entries A and B the result is
            ' "A.MonthDescription - A.StatusDescription", a line break, then the same for B. It
            ' returns "Unknown" when the collection is Nothing or empty.
            Dim strStatus As String = "Unknown"

            If m_IndividualsFutureIssuanceStatus IsNot Nothing AndAlso m_IndividualsFutureIssuanceStatus.Count > 0 Then
                strStatus = m_IndividualsFutureIssuanceStatus(0).MonthDescription & " - " & m_IndividualsFutureIssuanceStatus(0).StatusDescription

                If m_IndividualsFutureIssuanceStatus.Count > 1 Then strStatus &= vbCrLf & m_IndividualsFutureIssuanceStatus(1).MonthDescription & " - " & m_IndividualsFutureIssuanceStatus(1).StatusDescription
                If m_IndividualsFutureIssuanceStatus.Count > 2 Then strStatus &= vbCrLf & m_IndividualsFutureIssuanceStatus(2).MonthDescription & " - " & m_IndividualsFutureIssuanceStatus(2).StatusDescription
            End If

            Return strStatus
        End Get
    End Property

    Public ReadOnly Property FirstMonthFoodIssuanceStatus() As String
        Get
            ' Unlike IndividualFoodIssuanceStatus, the three per-month getters return
            ' String.Empty, not "Unknown", when their entry is missing.
            If m_IndividualsFutureIssuanceStatus IsNot Nothing AndAlso m_IndividualsFutureIssuanceStatus.Count > 0 Then
                Return m_IndividualsFutureIssuanceStatus(0).StatusDescription
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property SecondMonthFoodIssuanceStatus() As String
        Get
            If m_IndividualsFutureIssuanceStatus IsNot Nothing AndAlso m_IndividualsFutureIssuanceStatus.Count > 1 Then
                Return m_IndividualsFutureIssuanceStatus(1).StatusDescription
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property ThirdMonthFoodIssuanceStatus() As String
        Get
            If m_IndividualsFutureIssuanceStatus IsNot Nothing AndAlso m_IndividualsFutureIssuanceStatus.Count > 2 Then
                Return m_IndividualsFutureIssuanceStatus(2).StatusDescription
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property NextAppointment As String
        Get
            Return m_NextAppointment
        End Get
    End Property

    ''' <summary>
    ''' The individual's food issuance status for the next three months.
    ''' </summary>
    Public Property IndividualsFutureIssuanceStatus() As ObservableCollection(Of IndividualFutureIssuanceStatus)
        Get
            Return m_IndividualsFutureIssuanceStatus
        End Get
        Set(ByVal value As ObservableCollection(Of IndividualFutureIssuanceStatus))
            ' Raises no change notification, so the month getters and IndividualFoodIssuanceStatus
            ' are not refreshed in the UI by this setter.
            m_IndividualsFutureIssuanceStatus = value
        End Set
    End Property

    ''' <summary>
    ''' The individuals that share SSN with this individual.
    ''' </summary>
    Public ReadOnly Property LinkedIndividuals() As List(Of DuplicateIndividualLink)
        Get
            Return m_LinkedIndividuals
        End Get
    End Property

    ''' <summary>
    ''' Reads the individual's ID directly rather than from the cached header.
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return m_Individual.ID
        End Get
    End Property

    ''' <summary>
    ''' The individual header
    ''' </summary>
    Public ReadOnly Property IndividualHeaderDetails() As IndividualHeaderDetails
        Get
            Return m_IndividualHeaderDetails
        End Get
    End Property


    ''' <summary>
    ''' Initializes a new instance of the FamilyMemberVM class.
    ''' </summary>
    ''' <param name="Individual">The individual data.</param>
    ''' <exception cref="System.ArgumentNullException">Throws an exception if the individual is a null reference</exception>
    Public Sub New(ByVal Individual As Individual, ByVal HeaderDetails As IndividualHeaderDetails)
        'throw an exception if the individual is null
        If Individual Is Nothing Then Throw New ArgumentNullException("Individual")
        m_Individual = Individual

        Initialize(HeaderDetails)
    End Sub

    ''' <summary>
    ''' "Deceased" takes precedence over any age whenever DeceasedDate is set; otherwise the Age
    ''' type formats the age from the birth date. The "0" branch is for a missing individual, which
    ''' the constructor does not allow.
    ''' </summary>
    Private Function AgeToString() As String
        If m_Individual IsNot Nothing Then
            If m_Individual.DeceasedDate IsNot Nothing Then
                Return "Deceased"
            Else
                Return (New Age(m_Individual.DateOfBirth.Date)).ToString()
            End If
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Identify the status of the individual.
    ''' </summary>
    Private Sub GetParticipantHeaderInformation(ByVal HeaderDetails As IndividualHeaderDetails)

        ' When no header details are supplied, as in UpdateProperties, a new
        ' IndividualHeaderDetails is built from the individual's ID and FamilyID.
        If HeaderDetails Is Nothing Then
            m_IndividualHeaderDetails = New IndividualHeaderDetails(Individual.ID, Individual.FamilyID)
        Else
            m_IndividualHeaderDetails = HeaderDetails
        End If

        ' Status is kept as text; StatusName converts it for display.
        m_Status = m_IndividualHeaderDetails.Status.ToString
        m_IsCertified = m_IndividualHeaderDetails.IsCertified
        m_IsHighRisk = m_IndividualHeaderDetails.IsHighRisk
        m_ParticipantCertificationPeriod = m_IndividualHeaderDetails.CertificationPeriod
        m_ParticipantCertificationStartDate = m_IndividualHeaderDetails.CertificationStartDate
        m_ParticipantCertificationEndDate = m_IndividualHeaderDetails.CertificationEndDate
        m_NextFoodIssuanceDate = m_IndividualHeaderDetails.NextFoodIssuanceDate
        m_NextAppointment = m_IndividualHeaderDetails.NextScheduledAppointment

        ' Copies the header's issuance list into a new ObservableCollection. A Nothing list
        ' becomes an empty collection, so the getters see Count 0 rather than Nothing.
        If m_IndividualHeaderDetails.FoodIssuanceStatus IsNot Nothing Then
            m_IndividualsFutureIssuanceStatus = New ObservableCollection(Of IndividualFutureIssuanceStatus)(m_IndividualHeaderDetails.FoodIssuanceStatus)
        Else
            m_IndividualsFutureIssuanceStatus = New ObservableCollection(Of IndividualFutureIssuanceStatus)
        End If

        m_LinkedIndividuals = m_IndividualHeaderDetails.LinkedIndividuals
    End Sub

    ''' <summary>
    ''' The header must be read first; the remaining steps use only the individual.
    ''' </summary>
    Private Sub Initialize(Optional HeaderDetails As IndividualHeaderDetails = Nothing)
        GetParticipantHeaderInformation(HeaderDetails)
        m_Category = m_Individual.GetWICCategory().ToString()

        ' Only child individuals carry a gender here. A Child whose Gender is not Female is shown
        ' as "Male", and every non-child individual is shown as "Female".
        If m_Individual.IsChild Then
            m_Gender = If(CType(m_Individual, Child).Gender = Model.Gender.Female, "Female", "Male")
        Else
            m_Gender = "Female"
        End If

        m_GenderImageResource = FamilyBannerVM.GetGenderResource(m_Individual)
        m_Age = AgeToString()
        ' Taken from the family's WicId, not from the header's FamilyID.
        m_FamilyID = m_Individual.Family.WicId
    End Sub

    Public Sub UpdateProperties()
        ' Calls Initialize without header details, so any details passed to the constructor are
        ' replaced by a newly built IndividualHeaderDetails. Then RaisePropertyChanged is called
        ' with no property name.
        Initialize()
        RaisePropertyChanged()

    End Sub

    Public Sub UpdateIndividualsFoodIssuanceStatus(FamilyIssuanceDay As Integer)
        ' Does nothing unless the cached header marked the individual certified. It reads
        ' m_ParticipantCertificationStartDate.Value, so a certified individual is expected to have
        ' a start date; the end date is passed as is.
        If m_IsCertified Then
            Dim IndividualsFutureIssuanceStatus As List(Of IndividualFutureIssuanceStatus) = Individual.GetIndividualsFutureIssuanceStatus(Individual.ID, FamilyIssuanceDay, m_ParticipantCertificationStartDate.Value, m_ParticipantCertificationEndDate)
            m_NextFoodIssuanceDate = Individual.GetNextFoodIssuanceDate()

            ' A Nothing result keeps the previous collection, but the next issuance date above has
            ' already been updated.
            If IndividualsFutureIssuanceStatus IsNot Nothing Then
                m_IndividualsFutureIssuanceStatus = New ObservableCollection(Of IndividualFutureIssuanceStatus)(IndividualsFutureIssuanceStatus)
            End If

            ' Names exactly the issuance-related properties changed in this method, since only
            ' these fields were updated.
            RaisePropertyChanged("IndividualFoodIssuanceStatus", "FirstMonthFoodIssuanceStatus", "SecondMonthFoodIssuanceStatus", "ThirdMonthFoodIssuanceStatus", "IsNextFoodIssuanceDateAvailable", "NextFoodIssuanceDate")
        End If
    End Sub
End Class

''' <summary>
''' Holds three text cells for one grid row; the values are set in the constructor, and the
''' auto-properties raise no change notifications when reassigned.
''' </summary>
Public Class CustomGridItem
    Inherits ViewModelBase
    Public Sub New(C1 As String, C2 As String, C3 As String)
        Column1 = C1
        Column2 = C2
        Column3 = C3
    End Sub
    Public Property Column1 As String
    Public Property Column2 As String
    Public Property Column3 As String
End Class
