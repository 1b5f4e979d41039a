' Wraps one Individual model, either a Woman or a Child, as a view model for a row in an applicant
' list. Name, SSN, ID and audit properties read through to the wrapped model on each access.
' Certification, gender, WIC category and proof fields are worked out into private fields once, by
' Initialize or by the new-individual constructor, and keep those values until Initialize runs
' again. After the parameterless constructor, Initialize must be called before any property that
' reads m_Individual. Owners call RaisePropertyChangedOnID once an ID is assigned, and
' RaisePropertyChangedOnPGUpdate to refresh bindings.
Imports Tormevo.Model

Public Class ApplicantListMemberVM
    Inherits ViewModelBase

#Region "Properties"

    ''' <summary>
    ''' Expose the underlying Individual (Woman or Child) model
    ''' </summary>
    Private m_Individual As Individual

    Public ReadOnly Property IndividualModel As Individual
        Get
            Return m_Individual
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_Individual.ID
        End Get
    End Property

    Public ReadOnly Property IsExisting As Boolean
        Get
            ' An ID of zero or below counts as not yet stored, and Initialize only looks up
            ' certification details when this is True.
            Return (m_Individual.ID > 0)
        End Get
    End Property

    Private m_IsCertified As Boolean
    Public ReadOnly Property IsCertified As Boolean
        Get
            Return m_IsCertified
        End Get
    End Property

    Public ReadOnly Property ParticipantID As String
        Get
            Return m_Individual.ParticipantID
        End Get
    End Property

    Private m_FirstName As String
    Public ReadOnly Property FirstName As String
        Get
            Return m_Individual.FirstName
        End Get
    End Property

    Private m_MiddleName As String
    Public ReadOnly Property MiddleName As String
        Get
            Return m_Individual.MiddleName
        End Get
    End Property

    Private m_LastName As String
    Public ReadOnly Property LastName As String
        Get
            Return m_Individual.LastName
        End Get
    End Property

    Private m_Suffix As String
    Public ReadOnly Property Suffix As String
        Get
            Return m_Individual.Suffix
        End Get
    End Property

    Private m_Gender As String
    Public ReadOnly Property Gender As String
        Get
            Return m_Gender
        End Get
    End Property

    Private m_ProofOfIdentification As String
    Private m_ResidenceProof As String
    Public ReadOnly Property ResidenceProof As String
        Get
            Return m_ResidenceProof
        End Get
    End Property

    Private m_SSN As String
    Private m_IdenProof As Lookup.IdentityDocument
    Public Property ProofOfIdentification As Lookup.IdentityDocument
        Get
            Return m_IdenProof
        End Get
        Set(value As Lookup.IdentityDocument)
            ' Both notifications are raised so that bindings to the derived
            ' ProofOfIdentificationName refresh along with the document itself.
            m_IdenProof = value
            RaisePropertyChanged("ProofOfIdentification")
            RaisePropertyChanged("ProofOfIdentificationName")
        End Set
    End Property
    Public ReadOnly Property ProofOfIdentificationName As String
        Get
            ' Returns Nothing rather than failing when no identity document has been chosen.
            Return If(ProofOfIdentification IsNot Nothing, ProofOfIdentification.Name, Nothing)
        End Get
    End Property

    Private m_WicCategory As WicCategory
    Public ReadOnly Property WicCategory As WicCategory
        Get
            Return m_WicCategory
        End Get
    End Property

    Private m_WicCategoryText As String
    Public ReadOnly Property WicCategoryText As String
        Get
            Return m_WicCategoryText
        End Get
    End Property

    Public ReadOnly Property SSN As String
        Get
            Return m_Individual.SSN
        End Get
    End Property
    Public ReadOnly Property IsSSNVisible As Boolean
        Get
            ' Read from the global configuration on every access, and no change notification is
            ' raised for it.
            Return SystemConfiguration.Current.IsSSNVisible
        End Get
    End Property

    Private m_DateOfBirth As DateTime
    Public ReadOnly Property DateOfBirth As DateTime
        Get
            Return m_Individual.DateOfBirth
        End Get
    End Property


    Private m_CreatedDate As DateTime
    Public ReadOnly Property CreatedDate As Nullable(Of DateTime)
        Get
            ' Always wraps a value, so this never returns an empty Nullable, even when the model's
            ' date was never set.
            Return New Nullable(Of DateTime)(m_Individual.CreatedDate)
        End Get
    End Property

    Private m_CreatedBy As String
    Public ReadOnly Property CreatedBy As String
        Get
            ' A positive user ID is resolved to a name through AppUser.GetUser on every read.
            ' Otherwise the stored text is used, so a CreatedByAppUserID of 0 returns
            ' m_Individual.CreatedBy as it stands.
            If m_Individual.CreatedByAppUserID > 0 Then
                Return AppUser.GetUser(m_Individual.CreatedByAppUserID).UserName
            Else
                Return m_Individual.CreatedBy
            End If
        End Get
    End Property

    Private m_LastModifiedDate As DateTime
    Public ReadOnly Property LastModifiedDate As Nullable(Of DateTime)
        Get
            Return New Nullable(Of DateTime)(m_Individual.LastModifiedDate)
        End Get
    End Property

    Private m_LastModifiedBy As String
    Public ReadOnly Property LastModifiedBy As String
        Get
            ' Same resolution as CreatedBy: a positive user ID gives the looked-up user name, and
            ' zero or below gives the stored text.
            If m_Individual.LastModifiedByAppUserID > 0 Then
                Return AppUser.GetUser(m_Individual.LastModifiedByAppUserID).UserName
            Else
                Return m_Individual.LastModifiedBy
            End If
        End Get
    End Property

    Private m_FosterChild As Boolean
    Public ReadOnly Property FosterChild As Boolean
        Get
            Return m_FosterChild
        End Get
    End Property

    Public ReadOnly Property FosterCareEntryDate As Nullable(Of DateTime)
        Get
            Return m_Individual.FosterCareEntryDate
        End Get
    End Property

    Public ReadOnly Property ProofOfFosterCare As Tormevo.Model.Lookup.ProofOfFosterCare
        Get
            Return m_Individual.ProofOfFosterCare
        End Get
    End Property

    Private m_CertificationEndDate As String
    Public ReadOnly Property CertificationEndDate As String
        Get
            Return m_CertificationEndDate
        End Get
    End Property

    ''' <summary>
    ''' Overriding property from the base class so that a change
    ''' notification is raised when it is set
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(value As Boolean)
            MyBase.PageIsReadOnly = value
            ' The base setter is called first so that listeners reading the property on
            ' notification see the new value.
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' 'NotSearched', 'Searched', etc.
    ''' This enables us to pass the address planning 'LookUpState' from 
    ''' the demographics view to Person Search view and back.  
    ''' Cannot use the same model/VM and cannot pull up PFC twice and cannot use JoinTable.
    ''' </summary>
    Private m_DuplicateSearchSaveStatus As String
    Public Property DuplicateSearchSaveStatus As String
        Get
            Return m_DuplicateSearchSaveStatus
        End Get
        Set(value As String)
            ' Plain storage with no change notification, so bound views won't update when this is
            ' set.
            m_DuplicateSearchSaveStatus = value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor for existing individual model.
    ''' </summary>
    Public Sub New(individualModel As Individual)
        MyBase.New()
        ' Rejected here because Initialize reads members of the model straight away.
        If individualModel Is Nothing Then
            Throw New ArgumentNullException("individualModel")
        End If

        Initialize(individualModel)
    End Sub

    ''' <summary>
    ''' Constructor for new individual model.
    ''' </summary>
    Public Sub New(FirstName As String, LastName As String, MiddleName As String, Suffix As String, WICCategory As WicCategory,
                   Gender As Gender, SSN As String, DOB As Nullable(Of DateTime),
                   IdentityDocument As Lookup.IdentityDocument, IsFosterChild As Boolean, ProofOfFosterCare As Tormevo.Model.Lookup.ProofOfFosterCare,
                   FosterCareEntryDate As Nullable(Of DateTime))
        MyBase.New()

        ' Stays "Female" for every Woman; only the Child branch can change it.
        Dim OutGender As String = "Female"
        'Create New Individual
        If (WICCategory = WicCategory.Child1_4 OrElse WICCategory = WicCategory.Child5) Then
            m_Individual = New Child With {.Gender = Gender, .IsFosterChild = IsFosterChild, .ProofOfFosterCare = ProofOfFosterCare, .FosterCareEntryDate = FosterCareEntryDate}
            ' Compares the enum's name, so any Gender value whose name is not "Female" becomes
            ' "Male".
            OutGender = If(Gender.ToString = "Female", "Female", "Male")
        Else
            m_Individual = New Woman With {.WicCategory = WICCategory}
        End If
        m_Individual.FirstName = FirstName
        m_Individual.LastName = LastName
        m_Individual.MiddleName = MiddleName
        m_Individual.Suffix = Suffix
        m_Individual.SSN = SSN
        ' Created and modified stamps both use the logged-in user and the current time, so a
        ' logged-in user must exist before this constructor runs.
        m_Individual.LastModifiedByAppUserID = AppUser.LoggedInUser.ID
        m_Individual.LastModifiedDate = TormevoDateTime.Now
        m_Individual.CreatedDate = TormevoDateTime.Now
        m_Individual.CreatedByAppUserID = AppUser.LoggedInUser.ID

        ' A freshly built individual has no certification, so no end date is set either.
        m_IsCertified = False
        m_WicCategory = WICCategory
        m_WicCategoryText = m_WicCategory.ToString
        m_Individual.DateOfBirth = DOB
        m_IdenProof = IdentityDocument
        ' Empty because a new individual has no family yet to take a residence proof from.
        m_ResidenceProof = String.Empty
        m_FosterChild = IsFosterChild
        m_Gender = OutGender
    End Sub

#End Region

#Region "Methods"
    ''' <summary>
    ''' 1.9 Initialize of existing Individual model
    ''' </summary>
    Public Sub Initialize(Individual As Individual)
        m_Individual = Individual
        Dim Application As Application = m_Individual.Application
        'Added code for DE1109 : Demographics: CTP expiration date is not displayed
        If m_Individual IsNot Nothing AndAlso Application IsNot Nothing Then
            ' Certification is looked up only for stored individuals.
            If IsExisting Then
                Dim CertDetail = m_Individual.ActiveCertificationDetails
                ' The certification counts only if it ends today or later. With an end date of
                ' yesterday, the end-date text and the certified flag are left untouched.
                If CertDetail IsNot Nothing AndAlso CertDetail.EndDate >= TormevoDate.Today.Date Then
                    'm_IsCertified is set to true if a member is an 'Infant' OR if a member is a 'Woman' and ApplicationStatusID is not equal to '1'.
                    'ApplicationStatusID = 1 => 'Applicant', 2 => 'Certified', 3 => 'NoLongerInterested', 4 => 'Disqualified', 5 => 'CertificationExpired'
                    m_CertificationEndDate = CertDetail.EndDate.ToShortDateString()
                    ' Any status other than 1 counts as certified. For example, status 3 with an
                    ' unexpired end date gives IsCertified True.
                    m_IsCertified = Not (Application.ApplicationStatusID.Equals(1))
                End If
            End If

            ' Rebuilt from the Application on each call, which replaces any document set earlier
            ' through the ProofOfIdentification setter.
            m_IdenProof = New Lookup.IdentityDocument(Application.IdentificationProof)
            Dim ResidenceProof As Tormevo.Model.Lookup.ResidenceProof = m_Individual.Family.ResidenceProof
            ' Falls back to an empty string when the family has no residence proof, matching the
            ' new-individual constructor.
            m_ResidenceProof = If(ResidenceProof IsNot Nothing, ResidenceProof.Name, String.Empty)
        Else
            m_ResidenceProof = String.Empty
        End If

        ' Anything that is not a Woman is cast to Child; the category is read from the model in
        ' either branch.
        If m_Individual.IsWoman Then
            Dim currentWoman As Woman = CType(m_Individual, Woman)
            m_WicCategory = currentWoman.WicCategory
            m_Gender = "Female"
        Else
            Dim currentChild As Child = CType(m_Individual, Child)
            m_WicCategory = currentChild.WicCategory
            ' Only "F" maps to "Female". Any other code, including an empty one, gives "Male".
            m_Gender = If(currentChild.GenderValue = "F", "Female", "Male")
        End If

        ' The text is the enum member's name, the same as in the new-individual constructor.
        m_WicCategoryText = m_WicCategory.ToString
    End Sub

    Friend Sub RaisePropertyChangedOnID()
        ' These three properties all depend on the model's ID, so they are refreshed together
        ' after the ID changes.
        RaisePropertyChanged("ID", "ParticipantID", "IsExisting")
    End Sub

    Friend Sub RaisePropertyChangedOnPGUpdate(Optional PropertyName As String = "")
        ' An empty or missing name calls the base class's parameterless overload. Otherwise only
        ' the named property is announced.
        If (String.IsNullOrEmpty(PropertyName)) Then
            RaisePropertyChanged()
        Else
            RaisePropertyChanged(PropertyName)
        End If
    End Sub
#End Region

End Class
