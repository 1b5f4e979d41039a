' Drives a screen for referring a family's members to outside organizations. The constructor works
' out where the family lives, and Intialization loads lookups and defaults and runs a first
' search. Each search goes through GetReferredOrganizations and GetReferralOrganizations. That
' path rebuilds the system-suggested referral types, then calls one of four query methods chosen
' by SelectedReferCloseTo, and each fills m_OrgResults. Pairs of individual and organization
' collect in m_AddIndividualsToList. Save turns them into ReferralContact records and then resets
' that list, the suggestions and the comment thread. Separate paths show saved referral history
' for follow-up edits, deletion and printing a notification form.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Framework.Logging
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework.ServiceLocation
Imports System.Windows.Documents
Imports System.IO
Imports System.Windows.Markup
Imports System.Xml
Imports System.Windows.Xps.Packaging
Imports iTextSharp.text.pdf.parser
Imports System.Collections.ObjectModel



''' <summary>
''' Implements ISavable, so a host can call Validate and Save. OnSave uses the same pair.
''' </summary>
Public Class ReferralContactVM
    Inherits ViewModelBase
    Implements ISavable

    ''' <summary>
    ''' Holds the family passed to the constructor. Read it through the Family property, which
    ''' re-fetches it from the cache.
    ''' </summary>
    Dim m_Family As Family
    Dim m_Organization As Organization
    Dim m_ReferralContact As ReferralContact
    ''' <summary>
    ''' Starts as an empty list. Intialization replaces it with the configured referral types, with
    ''' an "All" entry at the front.
    ''' </summary>
    Dim m_ProgramName As IList(Of ReferralType) = New List(Of ReferralType)
    Dim m_ProgramNameSelected As ReferralType
    Dim m_SelectedMile As Integer?
    Dim m_OrgResults As IList(Of OrganizationVM)
    Dim m_ViewOrgResults As IList(Of OrganizationVM)
    Dim m_ReferralContactHistory As ObservableCollection(Of ReferralContactDetail)
    Dim m_SelectedReferralHistory As ReferralContactDetail
    Dim m_ReferralContactDetailVM As ReferralContactDetail
    Dim m_SelectedOrg As OrganizationVM
    Dim m_OutGoingReferralDetails As ReferralDetailClass
    Dim m_ProviderName As String
    Dim m_ContactPerson As String
    Dim m_ReferralDate As DateTime?
    Dim m_ReferralResult As ReferralResult
    Dim m_ReferralRefused As ReferralRefusedReason
    Dim m_ReferralType As ReferralType
    ''' <summary>
    ''' Coordinates of the family's address, taken from the stored address or from the geocoder.
    ''' Proximity searches for Home and Both need both values.
    ''' </summary>
    Dim _Latitude, _Longitude As Decimal?
    ''' <summary>
    ''' Clinic coordinates filled by GetClinicAddress. Proximity searches for Clinic and Both use
    ''' them.
    ''' </summary>
    Dim _ClinicLatitude, _ClinicLongitude As Decimal?
    ''' <summary>
    ''' County IDs from the family's and the clinic's addresses. County searches for Home, Clinic
    ''' and Both use these directly instead of the county the user picked.
    ''' </summary>
    Dim _CountyId, _ClinicCountyId As Integer?
    Dim _ZipCode As String
    Dim _ClinicZipCode As String
    Dim m_SelectAll As Boolean
    ''' <summary>
    ''' Referral type IDs suggested for this family, rebuilt on every search. The same ID can appear
    ''' more than once, which is harmless because the list is only tested with Contains.
    ''' </summary>
    Dim _SystemSuggestedReferralTypeIDs As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Maps a suggested referral type ID to the individuals it was suggested for.
    ''' convertOrgModelToVM copies these individuals onto each organization of that type.
    ''' </summary>
    Dim _ReferralTypeIDswithIndividuals As New Dictionary(Of Integer, List(Of Individual))
    ''' <summary>
    ''' Results of the last "All" proximity search near the family. A later search for one program
    ''' filters this list instead of querying again.
    ''' </summary>
    Dim _ListofAllHomeOrganizations As IList(Of Organization) = New List(Of Organization)
    ''' <summary>
    ''' Same cache as above, but for "All" proximity searches near the clinic.
    ''' </summary>
    Dim _ListofAllClinicOrganizations As IList(Of Organization) = New List(Of Organization)
    Dim _ListofAllBothOrganizations As IList(Of Organization) = New List(Of Organization)
    ''' <summary>
    ''' IDs of the family's living individuals, taken once in Intialization. Every referral history
    ''' load uses them.
    ''' </summary>
    Dim m_IndividualIDs As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Adjunct programs that carry a referral type, loaded in Intialization. GetAdjunctPrograms
    ''' reads them.
    ''' </summary>
    Dim m_AdjunctPrograms As List(Of AdjunctProgram)
    ''' <summary>
    ''' Adjunct details recorded for the family's individuals. GetAdjunctPrograms uses them to skip
    ''' individuals already enrolled in a program.
    ''' </summary>
    Dim m_AdjunctDetails As IList(Of AdjunctDetail) = New List(Of AdjunctDetail)
    Dim m_DocumentXAML As String

    Dim m_GetPrintPreviewTemplates As PrintPreviewTemplate

    Dim m_MapPopup As ReferralContactMapPopup
    Dim m_ReferralContactDetail As ReferralContactDetail
    Dim m_ThreadedCommentsVM As ThreadedComments

    ''' <summary>
    ''' Each read replaces m_Family with the cached instance for the same ID, so callers see the
    ''' cached copy. Without a family it returns Nothing.
    ''' </summary>
    Protected ReadOnly Property Family As Family
        Get
            If m_Family IsNot Nothing Then
                m_Family = Cache.Retrieve(Of Family)(m_Family.ID)
            End If
            Return m_Family
        End Get
    End Property

    Public Property MapPopup As ReferralContactMapPopup
        Get
            Return m_MapPopup
        End Get
        Set(ByVal value As ReferralContactMapPopup)
            m_MapPopup = value
            RaisePropertyChanged("MapPopup")
        End Set
    End Property

    Public ReadOnly Property Clinic As Model.Clinic
        Get
            Return Clinic.Current
        End Get
    End Property

    Public Property ProgramName As IList(Of ReferralType)
        Get
            Return m_ProgramName
        End Get
        Set(ByVal value As IList(Of ReferralType))
            m_ProgramName = value
            RaisePropertyChanged("ProgramName")
        End Set
    End Property
    Public Property ProgramNameSelected As ReferralType
        Get
            Return m_ProgramNameSelected
        End Get
        Set(ByVal value As ReferralType)
            m_ProgramNameSelected = value
            RaisePropertyChanged("ProgramNameSelected")
        End Set
    End Property
    Public Property OrgResults As IList(Of OrganizationVM)
        Get
            Return m_OrgResults
        End Get
        Set(ByVal value As IList(Of OrganizationVM))
            m_OrgResults = value
            RaisePropertyChanged("OrgResults")
        End Set
    End Property
    Public Property ViewOrgResults As IList(Of OrganizationVM)
        Get
            Return m_ViewOrgResults
        End Get
        Set(ByVal value As IList(Of OrganizationVM))
            m_ViewOrgResults = value
            RaisePropertyChanged("ViewOrgResults")
        End Set
    End Property
    Public Property SelectedOrg As OrganizationVM
        Get
            Return m_SelectedOrg
        End Get
        Set(ByVal value As OrganizationVM)
            m_SelectedOrg = value
            ClearValidationErrors("SelectedOrg")
            ' A new ReferralDetailClass is built only when an organization is chosen. Clearing the
            ' selection leaves the previous details object in place.
            If value IsNot Nothing Then
                m_OutGoingReferralDetails = New ReferralDetailClass(m_SelectedOrg)
            End If
            ' The details object is rebuilt inside this setter, so both names are raised to let
            ' bindings to either one refresh.
            RaisePropertyChanged("OutGoingReferralDetails", "SelectedOrg")
        End Set
    End Property
    Public ReadOnly Property ReferralContact As ReferralContact
        Get

            Return m_ReferralContact

        End Get

    End Property
    Public Property OutGoingReferralDetails As ReferralDetailClass
        Get
            Return m_OutGoingReferralDetails
        End Get
        Set(ByVal value As ReferralDetailClass)
            m_OutGoingReferralDetails = value
            RaisePropertyChanged("OutGoingReferralDetails")
        End Set
    End Property
    Public Property ReferralContactDetail As ReferralContactDetail

        Get
            Return m_ReferralContactDetail
        End Get
        Set(ByVal value As ReferralContactDetail)
            m_ReferralContactDetail = value
            RaisePropertyChanged("ReferralContactDetail")
        End Set
    End Property
    Public Property ReferralContactHistory As ObservableCollection(Of ReferralContactDetail)
        Get
            Return m_ReferralContactHistory
        End Get
        Set(ByVal value As ObservableCollection(Of ReferralContactDetail))
            m_ReferralContactHistory = value
            RaisePropertyChanged("ReferralContactHistory")
        End Set
    End Property
    Public Property SelectedReferralHistory As ReferralContactDetail
        Get
            Return m_SelectedReferralHistory
        End Get
        Set(ByVal value As ReferralContactDetail)
            m_SelectedReferralHistory = value
            RaisePropertyChanged("SelectedReferralHistory")
        End Set
    End Property
    Public Property ReferralContactDetailVM As ReferralContactDetail
        Get
            Return m_ReferralContactDetailVM
        End Get
        Set(ByVal value As ReferralContactDetail)
            m_ReferralContactDetailVM = value
            RaisePropertyChanged("ReferralContactDetailVM")
        End Set
    End Property
    Public Property ReferralResult As ReferralResult
        Get
            Return m_ReferralResult
        End Get
        Set(ByVal value As ReferralResult)
            m_ReferralResult = value
            RaisePropertyChanged("ReferralResult")
            ' Clears validation errors for ReferralResult after the change is raised, so an
            ' earlier error goes away as soon as a value is picked.
            ClearValidationErrors("ReferralResult")
        End Set
    End Property

    Public ReadOnly Property AdjunctPrograms As List(Of AdjunctProgram)
        Get
            Return m_AdjunctPrograms
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. The three comment events all go to NotifyThreadedCommentsUpdated,
    ''' which passes the comment thread's dirty state on to the page.
    ''' </summary>
    Public ReadOnly Property ThreadedCommentsVM As ThreadedComments
        Get
            ' The comment handlers are attached here, when the view model is first created,
            ' and again where ClearReferralContactDetail replaces it.
            If m_ThreadedCommentsVM Is Nothing Then
                m_ThreadedCommentsVM = New ThreadedComments
                AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
                AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated

            End If
            Return m_ThreadedCommentsVM
        End Get
    End Property
    Private Sub NotifyThreadedCommentsUpdated(commentItem As CommentItem)
        If m_ThreadedCommentsVM Is Nothing Then Return

        ' Comment changes only ever raise the flag; PageIsDirty is never reset here.
        If m_ThreadedCommentsVM.PageIsDirty Then PageIsDirty = True
    End Sub

    ''' <summary>
    ''' Unlike the other flags, this setter changes the organizations in the current view, not only
    ''' its own field.
    ''' </summary>
    Public Property SelectAll As Boolean
        Get
            Return m_SelectAll
        End Get
        Set(ByVal value As Boolean)
            ' Marks the page dirty only when the value really changes, so setting the same value
            ' again leaves PageIsDirty alone.
            If m_SelectAll <> value Then PageIsDirty = True

            m_SelectAll = value
            If ViewOrgResults IsNot Nothing AndAlso ViewOrgResults.Count <> 0 Then
                For Each org As OrganizationVM In ViewOrgResults
                    ' Changes only eligible organizations whose state differs. Each change can
                    ' raise OnOrganizationSelectionChanged, and CheckSelection then adjusts
                    ' m_SelectAll directly.
                    If org.IsEligible AndAlso org.IsSelected <> value Then org.IsSelected = value
                Next
            End If
            RaisePropertyChanged("SelectAll")
        End Set
    End Property

    Dim m_IsOnlySystemSuggested As Boolean
    ''' <summary>
    ''' Setting this runs a full organization search, including the lookup queries. Intialization
    ''' sets it once to run the first search.
    ''' </summary>
    Public Property IsOnlySystemSuggested As Boolean
        Get
            Return m_IsOnlySystemSuggested
        End Get
        Set(ByVal value As Boolean)
            m_IsOnlySystemSuggested = value
            ' Writes the backing field, so the ViewOrgResults setter does not run. The change is
            ' raised by hand below.
            m_ViewOrgResults = GetReferredOrganizations()
            If m_ViewOrgResults.Count = 0 Then
                PostStatusMessage("No results found.")
            End If

            ' The miles column is shown only when the miles picker was visible at the time of the
            ' search.
            VisiableColumnMiles = VisiableMiles
            RaisePropertyChanged("ViewOrgResults", "IsOnlySystemSuggested")
        End Set
    End Property

    Dim m_IsHomelessFamily As Boolean
    Public Property IsHomelessFamily As Boolean
        Get
            Return m_IsHomelessFamily
        End Get
        Set(value As Boolean)
            m_IsHomelessFamily = value
            RaisePropertyChanged("IsHomelessFamily")
        End Set
    End Property

    Public Property SelectedMile As Integer?
        Get
            Return m_SelectedMile
        End Get
        Set(ByVal value As Integer?)
            m_SelectedMile = value
            RaisePropertyChanged("SelectedMile")
        End Set
    End Property
    Dim m_MilesList As List(Of Integer) = New List(Of Integer)
    Public ReadOnly Property MilesList As List(Of Integer)
        Get
            Return m_MilesList
        End Get
    End Property

    Dim m_ReferCloseTo As List(Of String) = New List(Of String)
    Public Property ReferCloseTo As List(Of String)
        Get
            Return m_ReferCloseTo
        End Get
        Set(value As List(Of String))
            m_ReferCloseTo = value
            RaisePropertyChanged("ReferCloseTo")
        End Set
    End Property

    Dim m_SelectedReferCloseTo As String
    ''' <summary>
    ''' The refer-close-to choice decides which search types are offered and which pickers are
    ''' visible.
    ''' </summary>
    Public Property SelectedReferCloseTo As String
        Get
            Return m_SelectedReferCloseTo
        End Get
        Set(value As String)
            m_SelectedReferCloseTo = value
            ' "Other" offers only County and ZIP Code. It goes through the SelectedSearchType
            ' setter, so the county picker is shown and set to the family's county.
            If m_SelectedReferCloseTo = "Other" Then
                m_SearchTypes = New List(Of String)
                m_SearchTypes.Add("County")
                m_SearchTypes.Add("ZIP Code")
                SelectedSearchType = m_SearchTypes(0)
                m_VisiableMiles = False
                VisiableCounty = True
                m_VisiableZipCode = False
            Else
                ' Home, Clinic and Both add Proximity at the front and select it by writing the
                ' field. The SelectedSearchType setter's visibility logic is therefore skipped.
                m_SearchTypes = New List(Of String)
                m_SearchTypes.Add("Proximity")
                m_SearchTypes.Add("County")
                m_SearchTypes.Add("ZIP Code")
                m_SelectedSearchType = m_SearchTypes.First()
                m_VisiableMiles = True
                VisiableCounty = False
                m_VisiableZipCode = False
            End If

            RaisePropertyChanged("SelectedReferCloseTo", "SearchTypes", "VisiableMiles", "SelectedSearchType", "VisiableZipCode")
        End Set
    End Property

    Dim m_SearchTypes As List(Of String) = New List(Of String)
    Public Property SearchTypes As List(Of String)
        Get
            Return m_SearchTypes
        End Get
        Set(value As List(Of String))
            m_SearchTypes = value
            RaisePropertyChanged("SearchTypes")
        End Set
    End Property

    Dim m_SelectedSearchType As String
    ''' <summary>
    ''' Sets which pickers are visible. Only "Other" shows the county or ZIP picker, because the
    ''' other choices take the county and ZIP from stored addresses.
    ''' </summary>
    Public Property SelectedSearchType As String
        Get
            Return m_SelectedSearchType
        End Get
        Set(value As String)
            m_SelectedSearchType = value
            If m_SelectedReferCloseTo = "Other" Then
                If m_SelectedSearchType = "County" Then
                    VisiableMiles = False
                    VisiableCounty = True
                    VisiableZipCode = False
                ElseIf m_SelectedSearchType = "ZIP Code" Then
                    VisiableMiles = False
                    VisiableCounty = False
                    VisiableZipCode = True
                End If
            Else
                ' Example: Clinic with County hides all three pickers, and
                ' GetClinicRelatedOrganization then searches _ClinicCountyId. Proximity shows only
                ' the miles picker.
                If m_SelectedSearchType = "County" Then
                    VisiableMiles = False
                    VisiableCounty = False
                    VisiableZipCode = False
                ElseIf m_SelectedSearchType = "ZIP Code" Then
                    VisiableMiles = False
                    VisiableCounty = False
                    VisiableZipCode = False
                Else
                    VisiableMiles = True
                    VisiableCounty = False
                    VisiableZipCode = False
                End If
            End If

            RaisePropertyChanged("SelectedSearchType")
        End Set
    End Property

    Dim m_VisiableMiles As Boolean = True
    Public Property VisiableMiles As Boolean
        Get
            Return m_VisiableMiles
        End Get
        Set(value As Boolean)
            m_VisiableMiles = value
            RaisePropertyChanged("VisiableMiles")
        End Set
    End Property

    Dim m_VisiableCounty As Boolean
    Public Property VisiableCounty As Boolean
        Get
            Return m_VisiableCounty
        End Get
        Set(value As Boolean)
            ' Showing the county picker preselects the family's county, and hiding it clears
            ' SelectedCounty.
            m_VisiableCounty = value
            If value Then
                If _CountyId IsNot Nothing Then
                    ' Single needs exactly one county in m_Counties with that ID and throws
                    ' otherwise. Intialization therefore loads Counties before the first time this
                    ' becomes True.
                    SelectedCounty = (From _C In m_Counties Where _C.ID = _CountyId.Value).Single()
                End If
            Else
                SelectedCounty = Nothing
            End If
            RaisePropertyChanged("VisiableCounty", "SelectedCounty")
        End Set
    End Property

    Dim m_VisiableZipCode As Boolean
    Public Property VisiableZipCode As Boolean
        Get
            Return m_VisiableZipCode
        End Get
        Set(value As Boolean)
            m_VisiableZipCode = value
            RaisePropertyChanged("VisiableZipCode")
        End Set
    End Property

    Dim m_ZipCode As String
    Public Property ZIPCode As String
        Get
            Return m_ZipCode
        End Get
        Set(value As String)
            m_ZipCode = value
            RaisePropertyChanged("ZIPCode")
        End Set
    End Property

    Dim m_Counties As IList(Of County) = New List(Of County)
    Public Property Counties As IList(Of County)
        Get
            Return m_Counties
        End Get
        Set(value As IList(Of County))
            m_Counties = value
            RaisePropertyChanged("Counties")
        End Set
    End Property

    Dim m_SelectedCounty As County
    Public Property SelectedCounty As County
        Get
            Return m_SelectedCounty
        End Get
        Set(value As County)
            m_SelectedCounty = value
            RaisePropertyChanged("SelectedCounty")
        End Set
    End Property
    Dim m_VisiableColumnMiles As Boolean = False
    Public Property VisiableColumnMiles As Boolean
        Get
            Return m_VisiableColumnMiles
        End Get
        Set(value As Boolean)
            m_VisiableColumnMiles = value
            RaisePropertyChanged("VisiableColumnMiles")
        End Set
    End Property
    Dim m_CanAddIndividual As Boolean
    Public Property CanAddIndividual As Boolean
        Get
            Return m_CanAddIndividual
        End Get
        Set(value As Boolean)
            m_CanAddIndividual = value
            RaisePropertyChanged("CanAddIndividual")
        End Set
    End Property
    Dim m_AddIndividuals As ShowIndividualsList
    Public Property AddIndividuals As ShowIndividualsList
        Get
            ' The getter also makes sure the pending-referral collection exists with its change
            ' handler. It still returns m_AddIndividuals.
            If m_AddIndividualsToList Is Nothing Then
                m_AddIndividualsToList = New ObservableCollection(Of AddIndividualsToList)
                AddHandler m_AddIndividualsToList.CollectionChanged, AddressOf OnAddIndividualsToListChanged

            End If

            Return m_AddIndividuals
        End Get
        Set(ByVal value As ShowIndividualsList)
            m_AddIndividuals = value
            RaisePropertyChanged("AddIndividuals")
        End Set


    End Property

    '********* AddIndividualtoList
    ' BEGIN ADD-INDIVIDUAL CODE
    Dim m_AddIndividualsToList As ObservableCollection(Of AddIndividualsToList)
    Public Property AddIndividualsToList As ObservableCollection(Of AddIndividualsToList)
        Get
            Return m_AddIndividualsToList
        End Get
        Set(ByVal value As ObservableCollection(Of AddIndividualsToList))
            m_AddIndividualsToList = value
            RaisePropertyChanged("AddIndividualsToList")
        End Set
    End Property
    Dim m_SelectedAddIndividualsToList As AddIndividualsToList
    Public Property SelectedAddIndividualsToList As AddIndividualsToList
        Get
            Return m_SelectedAddIndividualsToList
        End Get
        Set(ByVal value As AddIndividualsToList)
            m_SelectedAddIndividualsToList = value
            RaisePropertyChanged("SelectedAddIndividualsToList")
        End Set
    End Property
    Dim m_AddIndividualsVisible As Boolean
    Public Property AddIndividualsVisible As Boolean
        Get
            Return m_AddIndividualsVisible
        End Get
        Set(ByVal value As Boolean)
            m_AddIndividualsVisible = value
            RaisePropertyChanged("AddIndividualsVisible")
        End Set
    End Property
    Dim m_ShowReferralDetailHistory As Boolean
    Public Property ShowReferralDetailHistory As Boolean
        Get
            Return m_ShowReferralDetailHistory
        End Get
        Set(ByVal value As Boolean)
            ' History is loaded only when it is first shown. Later reloads come from UpdateHistory
            ' calls after a detail is saved or the page is cleared.
            If value = True Then
                If m_ReferralContactHistory Is Nothing Then
                    UpdateHistory()
                End If
            End If
            m_ShowReferralDetailHistory = value
            RaisePropertyChanged("ShowReferralDetailHistory", "ReferralContactHistory")
        End Set
    End Property

    Public Property DocumentXAML As String
        Get
            Return m_DocumentXAML
        End Get
        Set(ByVal value As String)
            m_DocumentXAML = value
            RaisePropertyChanged("DocumentXAML")
        End Set
    End Property
    Public Property GetPrintPreviewTemplates As PrintPreviewTemplate
        Get
            Return m_GetPrintPreviewTemplates
        End Get
        Set(value As PrintPreviewTemplate)
            m_GetPrintPreviewTemplates = value
            RaisePropertyChanged("GetPrintPreviewTemplates")
        End Set
    End Property
    ''' <summary>
    ''' Uses the navigation manager's current family. HelpLink is set after the chained constructor,
    ''' because VB requires the Me.New call to come first.
    ''' </summary>
    Public Sub New()
        Me.New(ParticipantServicesNavigationManager.Current.CurrentFamily)
        HelpLink = Help.Referral_Program
    End Sub

    ''' <summary>
    ''' With a Nothing family none of the setup runs, and the referral contact, the lists and the
    ''' search state keep their defaults.
    ''' </summary>
    Public Sub New(ByVal family As Family)

        If Not family Is Nothing Then
            m_Family = family
            ' The physical address is preferred. The mailing address is used only when there is no
            ' physical address, and it is never geocoded.
            If m_Family.PhysicalAddress IsNot Nothing Then
                If m_Family.PhysicalAddress.Latitude IsNot Nothing Then
                    _Latitude = m_Family.PhysicalAddress.Latitude.Value
                Else
                    ' Geocodes only when the stored latitude is missing. Both values come from the
                    ' first "location" element, and only when the single "status" element reads
                    ' "OK". The text values are converted implicitly to Decimal.
                    Dim gc As System.Xml.Linq.XDocument = GeoCoder.GetGeocodeData(m_Family.PhysicalAddress.GetFullAddress())
                    If gc IsNot Nothing Then
                        Dim status As String = gc.Descendants("status").Single().Value
                        If status = "OK" Then
                            _Latitude = gc.Descendants("location")(0).Element("lat").Value
                            _Longitude = gc.Descendants("location")(0).Element("lng").Value
                        End If
                    End If
                End If
                ' A stored longitude overrides the geocoded one, even when the latitude came from
                ' the geocoder.
                If m_Family.PhysicalAddress.Longitude IsNot Nothing Then
                    _Longitude = m_Family.PhysicalAddress.Longitude.Value
                End If
                _CountyId = m_Family.PhysicalAddress.CountyID
                _ZipCode = m_Family.PhysicalAddress.ZipCode

            ElseIf m_Family.MailingAddress IsNot Nothing Then
                If m_Family.MailingAddress.Latitude IsNot Nothing Then
                    _Latitude = m_Family.MailingAddress.Latitude.Value
                End If
                If m_Family.MailingAddress.Longitude IsNot Nothing Then
                    _Longitude = m_Family.MailingAddress.Longitude.Value
                End If
                _CountyId = m_Family.MailingAddress.CountyID
                _ZipCode = m_Family.MailingAddress.ZipCode
            End If

            ' Runs only after the address fields are set, because the search it starts reads them.
            Intialization()

        End If

    End Sub

    ''' <summary>
    ''' The order matters. Clinic coordinates, counties and search types must be set before the last
    ''' three assignments, which choose the default view and run the first search.
    ''' </summary>
    Private Sub Intialization()
        m_ReferralContact = New ReferralContact()
        m_ReferralContact.ContactStaffAppUser = AppUser.LoggedInUser
        m_ReferralContact.ContactDate = TormevoDate.Today
        ' Takes the living individuals' IDs once. Referral history loads later use this fixed
        ' list.
        m_IndividualIDs = (From _Individual As Individual In m_Family.LivingIndividuals Select _Individual.ID).ToList()
        AddIndividualsVisible = False
        m_AddIndividualsToList = New ObservableCollection(Of AddIndividualsToList)
        ' The handler keeps AddIndividualsVisible and PageIsDirty in step with whether any
        ' referrals are pending.
        AddHandler m_AddIndividualsToList.CollectionChanged, AddressOf OnAddIndividualsToListChanged

        GetClinicAddress()

        ''Referral Program
        m_ProgramName = ConfigurationVM.ReferralType
        If m_ProgramName IsNot Nothing AndAlso m_ProgramName.Count <> 0 Then

            ' Looks for an "All" entry, so a list that already has one does not get a second.
            Dim referraltype_List As ReferralType = (From _Item In m_ProgramName Where _Item.Name = "All").FirstOrDefault

            If referraltype_List Is Nothing Then
                Dim referrallkp As New Tormevo.Model.Lookup.ReferralType
                ' The search methods find this entry by its Name "All" and then send no program
                ' ID. Its ID is not used in the query.
                referrallkp.ID = -99
                referrallkp.DisplayOrder = -99
                referrallkp.Name = "All"
                Dim referralvm As New Lookup.ReferralType(referrallkp)
                m_ProgramName.Insert(0, referralvm)
            End If

            m_ProgramNameSelected = m_ProgramName.First()

        End If

        m_SearchTypes.Add("Proximity")

        m_SearchTypes.Add("County")
        m_SearchTypes.Add("ZIP Code")

        ''Referral Miles

        For index As Integer = 5 To 50 Step 5
            ' The loop steps by 5 from 5 to 50, which gives ten radius choices. The first, 5,
            ' becomes the default.
            m_MilesList.Add(index)
        Next
        SelectedMile = m_MilesList.First()

        'Load all Counties
        Counties = County.GetAllCounties({AppUser.SelectedStateAgency.StateID}.ToList()).OrderBy(Function(x) x.CountyName).ToList()



        ''Referral Close
        If m_Family.HomelessStatus IsNot Nothing Then
            m_IsHomelessFamily = False
            GetClinicAddress()
            m_ReferCloseTo.Add("Clinic")
            m_ReferCloseTo.Add("Other")
        Else
            m_IsHomelessFamily = True
            m_ReferCloseTo.Add("Home")
            m_ReferCloseTo.Add("Clinic")
            m_ReferCloseTo.Add("Both")
            m_ReferCloseTo.Add("Other")
        End If


        ' Keeps only adjunct programs tied to a referral type, since GetAdjunctPrograms joins on
        ' that ID.
        m_AdjunctPrograms = IncomeContact.GetAdjunctPrograms().Where(Function(_I) _I.lkReferralTypeID IsNot Nothing).ToList()
        m_AdjunctDetails = m_Family.GetAdjunctDetailsForAllIndividualsInFamily()
        ' The field is set directly, so the SelectedReferCloseTo setter does not rebuild
        ' m_SearchTypes. SelectedSearchType then runs its "Other"/"County" branch, which shows the
        ' county picker with the family's county selected.
        m_SelectedReferCloseTo = "Other"
        SelectedSearchType = "County"
        ' This assignment runs the first search, so ViewOrgResults is never Nothing once
        ' initialization has finished.
        IsOnlySystemSuggested = False

        ' Holds the referral result that Save copies onto every detail it creates.
        m_ReferralContactDetail = New ReferralContactDetail()
    End Sub

    ''' <summary>
    ''' Wraps the search results in a new list and subscribes each organization's selection event,
    ''' so CheckSelection can keep SelectAll in step.
    ''' </summary>
    Private Function GetReferredOrganizations() As IList(Of OrganizationVM)

        Dim orgVMList As New List(Of OrganizationVM)
        ' GetReferralOrganizations also rebuilds the suggestion state that convertOrgModelToVM
        ' used while building these objects.
        m_OrgResults = GetReferralOrganizations()
        If m_OrgResults IsNot Nothing AndAlso m_OrgResults.Count > 0 Then

            For Each org As OrganizationVM In m_OrgResults
                AddHandler org.OnOrganizationSelectionChanged, AddressOf OnOrganizationSelectionChanged
                orgVMList.Add(org)
            Next
        End If
        Return orgVMList

    End Function
    ''' <summary>
    ''' Runs on any add, remove or reset. An empty list hides the pending panel and clears
    ''' PageIsDirty, whatever other edits are waiting.
    ''' </summary>
    Private Sub OnAddIndividualsToListChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        If AddIndividualsToList.Count = 0 Then
            AddIndividualsVisible = False
            PageIsDirty = False
        Else
            AddIndividualsVisible = True
            PageIsDirty = True


        End If

    End Sub
    ''' <summary>
    ''' Stored coordinates are copied as they are, so a stored latitude with no longitude leaves
    ''' _ClinicLongitude as Nothing. Geocoding needs at least one "location" element and does not
    ''' check the status.
    ''' </summary>
    Private Sub GetClinicAddress()
        Dim ClinicAddress As Address = Clinic.Current.CurrentPhysicalAddress

        If ClinicAddress IsNot Nothing Then
            If ClinicAddress.Latitude IsNot Nothing Then
                _ClinicLatitude = ClinicAddress.Latitude
                _ClinicLongitude = ClinicAddress.Longitude
            Else
                Dim gc As System.Xml.Linq.XDocument = GeoCoder.GetGeocodeData(ClinicAddress.GetFullAddress())
                If gc IsNot Nothing AndAlso gc.Descendants("location").Any() Then
                    _ClinicLatitude = gc.Descendants("location")(0).Element("lat").Value
                    _ClinicLongitude = gc.Descendants("location")(0).Element("lng").Value
                End If
            End If
            _ClinicCountyId = ClinicAddress.CountyID
            _ClinicZipCode = ClinicAddress.ZipCode

        End If
    End Sub
    ''' <summary>
    ''' Returns the referral contacts recorded for the individual IDs taken at initialization.
    ''' </summary>
    Private Function GetReferralContactHistory() As IList(Of ReferralContact)
        Return ReferralContact.GetFamilyReferralHistory(m_IndividualIDs)
    End Function

    ''' <summary>
    ''' Rebuilds the suggestions from the family's current state. Both collections are cleared
    ''' first, so each search starts fresh.
    ''' </summary>
    Private Sub GetSystemDefinedPrograms()

        _SystemSuggestedReferralTypeIDs.Clear()
        _ReferralTypeIDswithIndividuals.Clear()
        If Family.HomelessStatus IsNot Nothing Then
            ' Key 3 is added right after the Clear and maps straight to the living-individuals
            ' list, so there is no duplicate-key conflict.
            _SystemSuggestedReferralTypeIDs.Add(3)
            _ReferralTypeIDswithIndividuals.Add(3, m_Family.LivingIndividuals)
        End If

        For Each individual As Individual In Family.LivingIndividuals

            If individual.IsChild Then

                Dim child = CType(individual, Child)


                If child.Application.ImmunizationContact IsNot Nothing Then
                    ' Suggests type 1 for each child with an immunization contact whose status
                    ' name, lowercased, is not "up-to-date".
                    If child.Application.ImmunizationContact.ImmunizationStatus.Name.ToLower <> "up-to-date" Then
                        _SystemSuggestedReferralTypeIDs.Add(1)
                        MappingReferralTypeIDswithIndividuals(1, individual)
                    End If
                End If

            End If

            ' A new engine runs for each individual. Each biochemical risk factor with code "201"
            ' suggests type 2 for that individual.
            Dim objRiskFactorAssignmentEngine = New RiskFactorAssignmentEngine()
            Dim RiskCodeList As IList(Of RiskFactor) = objRiskFactorAssignmentEngine.AssignBioChemicalRiskFactors(individual, False)


            For Each riskfactor As RiskFactor In RiskCodeList

                If riskfactor.RiskCode.Code = "201" Then
                    _SystemSuggestedReferralTypeIDs.Add(2)
                    MappingReferralTypeIDswithIndividuals(2, individual)
                End If

            Next

        Next

    End Sub

    ''' <summary>
    ''' Adds the individual to the list already kept for that type, or starts a one-item list.
    ''' Example: mapping (2, A) and then (2, B) gives {2: [A, B]}. The same pair mapped twice is
    ''' stored twice.
    ''' </summary>
    Private Sub MappingReferralTypeIDswithIndividuals(ReferralTypeID As Integer, individual As Individual)

        ' On an empty dictionary this branch does the same as the not-found branch below.
        If _ReferralTypeIDswithIndividuals.Count = 0 Then
            _ReferralTypeIDswithIndividuals.Add(ReferralTypeID, {individual}.ToList())
        Else
            If _ReferralTypeIDswithIndividuals.Keys.Contains(ReferralTypeID) Then
                For Each type In _ReferralTypeIDswithIndividuals
                    If type.Key = ReferralTypeID Then
                        type.Value.Add(individual)
                    End If
                Next
            Else
                _ReferralTypeIDswithIndividuals.Add(ReferralTypeID, {individual}.ToList())
            End If
        End If

    End Sub

    ''' <summary>
    ''' Suggests each system-defined referral type that has an adjunct program, for individuals with
    ''' one of four WIC statuses who have no adjunct detail for that type's programs.
    ''' </summary>
    Private Sub GetAdjunctPrograms()
        Dim programs = (From _rt In ConfigurationVM.ReferralType
                       Join _AdjProgram In m_AdjunctPrograms On _rt.ReferralTypeModel.ID Equals _AdjProgram.lkReferralTypeID
                       Where _rt.ReferralTypeModel.IsSystemDefined = True
                       Select _rt.ID).ToList()

        Dim adjuctlst = New List(Of AdjunctDetail)()
        ' The result is program-level IDs, and each is compared with lkReferralTypeID to find the
        ' matching adjunct programs.
        For Each programid In programs

            If m_AdjunctDetails IsNot Nothing AndAlso m_AdjunctDetails.Count > 0 Then
                ' Recomputed for each program. If the family has no adjunct details, adjuctlst
                ' stays empty, and every qualifying individual is suggested.
                adjuctlst = (From _Detail In m_AdjunctDetails
                            Where m_AdjunctPrograms.Where(Function(_P) _P.lkReferralTypeID.HasValue AndAlso _P.lkReferralTypeID.Value = programid).Select(Function(_R) _R.ID).ToList().Contains(_Detail.AdjunctProgramID)).ToList()
            End If

            For Each _Individual In Me.Family.LivingIndividuals

                Dim wiccode As WicStatus = _Individual.WicStatus
                If wiccode = WicStatus.Participating Or wiccode = WicStatus.Certified Or wiccode = WicStatus.Over_income Or wiccode = WicStatus.Not_participating Then

                    ' Example: A is participating and has a detail for one of the program's
                    ' adjunct programs, and B is certified without one. Only B is mapped, and the
                    ' program ID is added.
                    If adjuctlst.Count > 0 Then
                        Dim programidexistwithadjunctprogram As Boolean = adjuctlst.Any(Function(_Detail) _Detail.IndividualID = _Individual.ID)
                        If Not programidexistwithadjunctprogram Then
                            MappingReferralTypeIDswithIndividuals(programid, _Individual)
                            _SystemSuggestedReferralTypeIDs.Add(programid)
                        End If

                    Else
                        MappingReferralTypeIDswithIndividuals(programid, _Individual)
                        _SystemSuggestedReferralTypeIDs.Add(programid)
                    End If

                End If

            Next

        Next

    End Sub

    'This function will filter system generated referralIds and other referralIds and return list of type organizationvm
    Private Function GetReferralOrganizations() As IList(Of OrganizationVM)

        ' Suggestions must be rebuilt before any query, because convertOrgModelToVM reads them to
        ' set each organization's system flag and its individuals.
        Try

            GetSystemDefinedPrograms()

            GetAdjunctPrograms()


            'We will get the system defined orgs and other orgs and store it in a property and when the checkbox is clicked 
            'If checkbox is checked only system defined will be displayed
            'if not all will be displayed

            m_OrgResults = New List(Of OrganizationVM)
            ' An unset or unknown choice matches no branch and returns the empty list made just
            ' above.
            If SelectedReferCloseTo = "Home" Then
                GetHomeRelatedOrganization()
            ElseIf SelectedReferCloseTo = "Clinic" Then
                GetClinicRelatedOrganization()
            ElseIf SelectedReferCloseTo = "Both" Then
                GetBothRelatedOrganization()
            ElseIf SelectedReferCloseTo = "Other" Then
                GetOtherRelatedOrganization()

            End If

        Catch e As Exception
            ' The exception is caught and dropped, so the caller gets whatever m_OrgResults held
            ' when the failure happened.
            Dim str As String = e.Message
        End Try

        Return m_OrgResults

    End Function
    ''' <summary>
    ''' "Other" searches use the county or ZIP the user entered, not the stored addresses.
    ''' </summary>
    Private Sub GetOtherRelatedOrganization()
        Dim resultOrgItems As IList(Of Organization) = New List(Of Organization)


        ' The county branch reads SelectedCounty.ID, so a county must be selected.
        ' ProgramNameSelected must be set for any branch.
        If SelectedSearchType = "County" Then
            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                ' The nine arguments are passed as: family lat/long, clinic lat/long, program ID
                ' (Nothing for "All"), miles, search type, county ID, ZIP. Only the last two are
                ' filled here.
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, SelectedCounty.ID, Nothing)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, SelectedCounty.ID, Nothing)
            End If



            ' In suggested-only mode, organizations whose referral type is not suggested are
            ' dropped. All kept ones get the system icon.
            If IsOnlySystemSuggested Then


                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

            Else

                ' Otherwise suggested organizations come first, then the rest, matched by
                ' organization ID. Example: results A (type 5), B (type 2), C (type 7) with
                ' suggestions {2} give B flagged, then A and C not flagged.
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                   Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                   Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next


                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next

            End If


        ElseIf SelectedSearchType = "ZIP Code" Then
            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                ' The ZIP branch passes the typed ZIPCode in the last argument. It then orders the
                ' results in the same suggested-first way.
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, Nothing, ZIPCode)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, Nothing, ZIPCode)
            End If

            If IsOnlySystemSuggested Then


                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))
                Next

            Else


                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                    Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                    Select SystemItems).ToList()

                Dim SystemList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))
                Next

                For Each org As Organization In resultOrgItems
                    If Not SystemList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))

                    End If
                Next

            End If


        End If

    End Sub
    ''' <summary>
    ''' "Both" searches around the family's and the clinic's location and merges the results.
    ''' </summary>
    Private Sub GetBothRelatedOrganization()

        Dim resultOrgItems As IList(Of Organization) = New List(Of Organization)

        If SelectedSearchType = "Proximity" Then
            Dim ClinicorgItems As IList(Of Organization) = New List(Of Organization)
            Dim HomeorgItems As IList(Of Organization) = New List(Of Organization)
            ' With all four coordinates known, one query passes both points together with the
            ' radius.
            If _Latitude IsNot Nothing AndAlso _Longitude IsNot Nothing AndAlso _ClinicLatitude IsNot Nothing AndAlso _ClinicLongitude IsNot Nothing Then


                If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                    resultOrgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, _ClinicLatitude, _ClinicLongitude, Nothing, SelectedMile, SelectedSearchType, Nothing, Nothing)
                Else
                    resultOrgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, _ClinicLatitude, _ClinicLongitude, ProgramNameSelected.ID, SelectedMile, SelectedSearchType, Nothing, Nothing)
                End If


            Else
                ' Otherwise each point that is known gets its own query. ClinicorgItems is filled
                ' from the family coordinates and HomeorgItems from the clinic coordinates. If
                ' neither point is known, both lists stay empty and nothing is found.
                If _Latitude IsNot Nothing AndAlso _Longitude IsNot Nothing Then
                    If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                        ClinicorgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, Nothing, Nothing, Nothing, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    Else
                        ClinicorgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, Nothing, Nothing, ProgramNameSelected.ID, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    End If
                End If

                If _ClinicLatitude IsNot Nothing AndAlso _ClinicLongitude IsNot Nothing Then
                    If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                        HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, _ClinicLatitude, _ClinicLongitude, Nothing, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    Else
                        HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, _ClinicLatitude, _ClinicLongitude, ProgramNameSelected.ID, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    End If
                End If


                ' Union removes only items that its default equality treats as equal. The ID loop
                ' below is what makes each organization appear once.
                ClinicorgItems = ClinicorgItems.Union(HomeorgItems).ToList()


                Dim OrgList As List(Of Integer) = New List(Of Integer)()

                ' Keeps the first occurrence of each ID. Example: results 1, 2 and 2, 3 from
                ' separate queries give 1, 2, 3.
                For Each orgItem As Organization In ClinicorgItems
                    If Not OrgList.Contains(orgItem.ID) Then
                        resultOrgItems.Add(orgItem)
                    End If
                    OrgList.Add(orgItem.ID)

                Next

            End If

            If IsOnlySystemSuggested Then
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

            Else
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next


                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next
            End If

        ElseIf SelectedSearchType = "County" Then
            Dim allOrgItems As IList(Of Organization) = New List(Of Organization)
            Dim ClinicorgItems As IList(Of Organization) = New List(Of Organization)
            Dim HomeorgItems As IList(Of Organization) = New List(Of Organization)

            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                ' County searches for "Both" query the family's county and the clinic's county
                ' separately, then merge and de-duplicate by ID as the proximity path does.
                ClinicorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, _CountyId, Nothing)
                HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, _ClinicCountyId, Nothing)

                ClinicorgItems = ClinicorgItems.Union(HomeorgItems).ToList()
                allOrgItems = ClinicorgItems
            Else
                ClinicorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, _CountyId, Nothing)
                HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, _ClinicCountyId, Nothing)

                ClinicorgItems = ClinicorgItems.Union(HomeorgItems).ToList()
                allOrgItems = ClinicorgItems
            End If


            Dim OrgList As List(Of Integer) = New List(Of Integer)()

            For Each Org As Organization In allOrgItems
                If Not OrgList.Contains(Org.ID) Then
                    resultOrgItems.Add(Org)
                End If
                OrgList.Add(Org.ID)

            Next

            If IsOnlySystemSuggested Then

                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

            Else

                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

                For Each org As Organization In resultOrgItems

                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next

            End If


        ElseIf SelectedSearchType = "ZIP Code" Then
            Dim allOrgItems As IList(Of Organization) = New List(Of Organization)
            Dim ClinicorgItems As IList(Of Organization) = New List(Of Organization)
            Dim HomeorgItems As IList(Of Organization) = New List(Of Organization)

            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                ' ZIP searches for "Both" use the ZIP codes of the family's and the clinic's
                ' addresses, merged and de-duplicated by ID.
                ClinicorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, Nothing, _ZipCode)
                HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, Nothing, _ClinicZipCode)

                ClinicorgItems = ClinicorgItems.Union(HomeorgItems).ToList()
                allOrgItems = ClinicorgItems
            Else
                ClinicorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, Nothing, _ZipCode)
                HomeorgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, Nothing, _ClinicZipCode)

                ClinicorgItems = ClinicorgItems.Union(HomeorgItems).ToList()
                allOrgItems = ClinicorgItems
            End If


            Dim OrgList As List(Of Integer) = New List(Of Integer)()

            For Each Org As Organization In allOrgItems
                If Not OrgList.Contains(Org.ID) Then
                    resultOrgItems.Add(Org)
                End If
                OrgList.Add(Org.ID)

            Next

            If IsOnlySystemSuggested Then

                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

            Else

                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next


                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next
            End If


        End If


    End Sub
    Private Sub GetClinicRelatedOrganization()


        Dim resultOrgItems As IList(Of Organization) = New List(Of Organization)

        ' Clinic proximity needs both clinic coordinates. Without them the results are replaced
        ' with an empty list.
        If SelectedSearchType = "Proximity" Then
            If _ClinicLatitude IsNot Nothing AndAlso _ClinicLongitude IsNot Nothing Then

                If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then

                    resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, _ClinicLatitude, _ClinicLongitude, Nothing, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    ' The cache is replaced only by an "All" search. A program-specific search
                    ' later reuses whatever radius that "All" search used.
                    _ListofAllClinicOrganizations = resultOrgItems
                Else

                    ' A non-empty cache is filtered by referral type without a new query. An empty
                    ' cache falls back to a query for the selected program.
                    If _ListofAllClinicOrganizations.Count > 0 Then


                        Dim newList = From Li In _ListofAllClinicOrganizations
                                      Where Li.ReferralTypeID = ProgramNameSelected.ID
                                      Select Li

                        resultOrgItems = newList.ToList()


                    Else
                        resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, _ClinicLatitude, _ClinicLongitude, ProgramNameSelected.ID, SelectedMile, SelectedSearchType, Nothing, Nothing)

                    End If

                End If


                If IsOnlySystemSuggested Then
                    Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                    For Each org As Organization In SystemDefinedOrganizationItems
                        m_OrgResults.Add(convertOrgModelToVM(org, True))
                    Next
                Else

                    Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                    Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                    Select SystemItems).ToList()

                    Dim SystemList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                    For Each org As Organization In SystemDefinedOrganizationItems
                        m_OrgResults.Add(convertOrgModelToVM(org, True))
                    Next

                    For Each org As Organization In resultOrgItems
                        If Not SystemList.Contains(org.ID) Then
                            m_OrgResults.Add(convertOrgModelToVM(org, False))

                        End If
                    Next
                End If

            Else
                m_OrgResults = New List(Of OrganizationVM)
            End If
        ElseIf SelectedSearchType = "County" Then
            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                ' Clinic county and ZIP searches use the clinic address's county and ZIP. They
                ' then order results suggested-first as the other methods do.
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, _ClinicCountyId, Nothing)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, _ClinicCountyId, Nothing)

            End If
            If IsOnlySystemSuggested Then
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next
            Else
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next

            End If


        ElseIf SelectedSearchType = "ZIP Code" Then

            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, Nothing, _ClinicZipCode)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, Nothing, _ClinicZipCode)

            End If
            If IsOnlySystemSuggested Then
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))
                Next
            Else
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next
            End If

        End If


    End Sub
    ''' <summary>
    ''' Mirrors the clinic search but centered on the family. It uses _Latitude/_Longitude, the home
    ''' cache, _CountyId and _ZipCode.
    ''' </summary>
    Private Sub GetHomeRelatedOrganization()

        Dim resultOrgItems As IList(Of Organization) = New List(Of Organization)

        If SelectedSearchType = "Proximity" Then
            If _Latitude IsNot Nothing AndAlso _Longitude IsNot Nothing Then

                If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                    resultOrgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, Nothing, Nothing, Nothing, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    _ListofAllHomeOrganizations = resultOrgItems
                Else
                    ' The home cache follows the same rules as the clinic cache. It is filled by
                    ' "All" proximity searches and filtered by ReferralTypeID on program-specific
                    ' ones.
                    If _ListofAllHomeOrganizations.Count > 0 Then


                        Dim newList = From Li In _ListofAllHomeOrganizations
                                      Where Li.ReferralTypeID = ProgramNameSelected.ID
                                      Select Li

                        resultOrgItems = newList.ToList()


                    Else
                        resultOrgItems = ReferralContact.GetListOfReferredOrganization(_Latitude, _Longitude, Nothing, Nothing, ProgramNameSelected.ID, SelectedMile, SelectedSearchType, Nothing, Nothing)
                    End If
                End If

                If IsOnlySystemSuggested Then
                    Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()

                    For Each org As Organization In SystemDefinedOrganizationItems
                        m_OrgResults.Add(convertOrgModelToVM(org, True))
                    Next
                Else
                    Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                    Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                    Select SystemItems).ToList()


                    Dim SystemList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                    For Each org As Organization In SystemDefinedOrganizationItems
                        m_OrgResults.Add(convertOrgModelToVM(org, True))
                    Next

                    For Each org As Organization In resultOrgItems
                        If Not SystemList.Contains(org.ID) Then
                            m_OrgResults.Add(convertOrgModelToVM(org, False))

                        End If
                    Next
                End If

            Else
                ' Without family coordinates a proximity search returns no organizations.
                m_OrgResults = New List(Of OrganizationVM)
            End If
        ElseIf SelectedSearchType = "County" Then
            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, _CountyId, Nothing)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, _CountyId, Nothing)

            End If
            If IsOnlySystemSuggested Then
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                For Each org As Organization In SystemDefinedOrganizationItems

                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next
            Else
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))
                    End If
                Next

            End If

        ElseIf SelectedSearchType = "ZIP Code" Then
            If ProgramNameSelected IsNot Nothing AndAlso ProgramNameSelected.Name = "All" Then
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, SelectedSearchType, Nothing, _ZipCode)
            Else
                resultOrgItems = ReferralContact.GetListOfReferredOrganization(Nothing, Nothing, Nothing, Nothing, ProgramNameSelected.ID, Nothing, SelectedSearchType, Nothing, _ZipCode)

            End If
            If IsOnlySystemSuggested Then
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))
                Next
            Else
                Dim SystemDefinedOrganizationItems = (From SystemItems In resultOrgItems
                                                     Where _SystemSuggestedReferralTypeIDs.Contains(SystemItems.ReferralTypeID)
                                                     Select SystemItems).ToList()


                Dim SystemDefinedList = (From System In SystemDefinedOrganizationItems Select System.ID).ToList()

                For Each org As Organization In SystemDefinedOrganizationItems
                    m_OrgResults.Add(convertOrgModelToVM(org, True))

                Next

                For Each org As Organization In resultOrgItems
                    If Not SystemDefinedList.Contains(org.ID) Then
                        m_OrgResults.Add(convertOrgModelToVM(org, False))

                    End If
                Next

            End If

        End If


    End Sub
    Public ReadOnly Property SaveCommand() As ICommand
        Get
            ' A new command object is created on each read. It is enabled whenever the page is not
            ' read-only.
            Return New RelayCommand(
             AddressOf OnSave, Function(a) Not PageIsReadOnly)
        End Get
    End Property
    ' BEGIN BUTTON CODE
    Private Sub OnSave(ByVal NavigateTo As Object)

        ' AddIndividualsVisible is True exactly when referrals are pending, so Save runs only when
        ' there is something to save.
        If AddIndividualsVisible Then
            If Save() = True Then
                ' After a successful save the organization selection and the select-all box are
                ' cleared for the next referral.
                SelectedOrg = Nothing
                SelectAll = False
            End If
        End If

    End Sub
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)

        End Get
    End Property
    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Publishes the navigate-back event with no save or prompt here.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
    Private Sub OnSearch(ByVal NavigateTo As Object)
        ' Resets the backing field directly, so the page is not marked dirty and no organization's
        ' selection changes.
        m_SelectAll = False
        Dim OrgList As IList(Of OrganizationVM) = New List(Of OrganizationVM)()

        ' With no program selected the query is skipped, and the previous results stay in place.
        If ProgramNameSelected IsNot Nothing Then
            ViewOrgResults = GetReferredOrganizations()
        End If

        ' Reads the field, which stays non-null because Intialization ran the first search.
        If m_ViewOrgResults.Count = 0 Then
            PostStatusMessage("No results found.")
        End If

        VisiableColumnMiles = VisiableMiles

        RaisePropertyChanged("ViewOrgResults", "SelectedOrg", "SelectAll")

    End Sub
    Public ReadOnly Property SearchCommand() As ICommand
        Get
            Return New RelayCommand(
            AddressOf OnSearch, Function(a) Not PageIsReadOnly)
        End Get
    End Property
    Private Sub OnMapSelected(ByVal e As Object)
        ' The map centers on the clinic for Clinic searches and on the family otherwise. It
        ' receives the full OrgResults, not the filtered view.
        If SelectedReferCloseTo = "Clinic" Then
            MapPopup = New ReferralContactMapPopup(OrgResults, Me.Clinic)
        Else
            MapPopup = New ReferralContactMapPopup(OrgResults, Family)
        End If
        MapPopup.PageIsDirty = False
        MapPopup.AppPermissionCode = 10098
        MapPopup.ShowPopup = True
        ' A popup is created each time, and its cancel handler is attached to that new instance
        ' before the map-changed event goes out.
        AddHandler MapPopup.CancelButtonPressed, AddressOf OnCancelButtonPressed
        EventAggregatorservice.EventService.GetEvent(Of Events.ParticipantServices.ReferralMapChangedEvent)().Publish(Nothing)
    End Sub
    Public ReadOnly Property MapSelectedCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnMapSelected, Function(a) SecurityManager.HasAccess(10098, True))
        End Get
    End Property
    Private Sub OnOK()
        ' Applies the popup's edits to the selected history entry only when the view model's
        ' validation passes.
        If IsValid Then
            Me.IsValidationErrorSummaryVisible = False
            Me.ReferralContactDetail.ShowPopup = False
            Dim org As New Organization()
            ' Looks up the organization again and writes back its ID. The lookup must find the
            ' organization, or reading org.ID fails.
            org = Organization.GetOrganization(SelectedReferralHistory.ReferralContactDetail.OrganizationID)
            SelectedReferralHistory.ReferralContactDetail.OrganizationID = org.ID
            SelectedReferralHistory.ReferralContactDetail.FollowUpResult = Me.ReferralContactDetail.FollowUpResult
            ' Comments are saved before the detail, so the new thread ID can go on the detail in
            ' the same save call.
            If (Me.ReferralContactDetail.ThreadedCommentsVM.PageIsDirty) Then
                'Add comments before saving
                Me.ReferralContactDetail.ThreadedCommentsVM.SaveCommentThread(False)
                SelectedReferralHistory.ReferralContactDetail.CommentThreadID = Me.ReferralContactDetail.ThreadedCommentsVM.CommentThreadID
            End If
            SelectedReferralHistory.ReferralContactDetail.FollowUpDate = Me.ReferralContactDetail.FollowUpDate
            SelectedReferralHistory.ReferralContactDetail.ID = Me.ReferralContactDetail.ID
            ' Saves the detail under its parent contact ID. UpdateHistory then reloads the list so
            ' it shows the stored data.
            m_ReferralContact.SaveOrUpdateReferralContactDetail(SelectedReferralHistory.ReferralContactDetail, SelectedReferralHistory.ReferralContactDetail.ReferralContactID)
            m_ReferralContactDetail.ReferralRefusedReason = Nothing
            UpdateHistory()

            Me.PostStatusMessage(StringTable.ReferralContact.PromptMessages.ReferralConatctDetailSave)
            RaisePropertyChanged("SelectedReferralHistory")


        End If

    End Sub
    Private Sub OnOpenHistoryPopup(ByVal ID As Object)
        Me.ClearAllValidationErrors()

        ' The popup edits a copy built from the selected history entry, and changes reach the
        ' entry only in OnOK. SelectedReferralHistory must be set.
        Me.ReferralContactDetail = New ReferralContactDetail(Me.SelectedReferralHistory.ReferralContactDetail, m_SelectedReferralHistory.ReferralContact)
        Me.ReferralContactDetail.AppPermissionCode = 10095 'View Referral History
        Dim vm As New MessageBoxVM
        ' The popup and this view model share one MessageBoxVM instance.
        Me.MessageBoxVM = vm
        Me.ReferralContactDetail.MessageBoxVM = vm
        Me.ReferralContactDetail.ShowPopup = True
        AddHandler Me.ReferralContactDetail.OKCommand, AddressOf OnOK

    End Sub
    Private Sub Validate(ByVal propertyName As String)
    End Sub
    ''' <summary>
    ''' Builds the display object for one organization. The system flag comes from the caller, and
    ''' the suggested individuals come from the mapping for its referral type.
    ''' </summary>
    Private Function convertOrgModelToVM(ByVal org As Organization, ByVal _VisiableSystemIcon As Boolean) As OrganizationVM
        Dim orgVM As New OrganizationVM(org)
        If org.PhysicalAddress IsNot Nothing Then
            ' Joins street lines, city and ZIP with single spaces, preferring the physical
            ' address. If an organization has neither address, FinalAddress is not set.
            orgVM.FinalAddress = org.PhysicalAddress.StreetAddress1 & " " & org.PhysicalAddress.StreetAddress2 & " " & org.PhysicalAddress.City & " " & org.PhysicalAddress.ZipCode
        ElseIf org.MailingAddress IsNot Nothing Then
            orgVM.FinalAddress = org.MailingAddress.StreetAddress1 & " " & org.MailingAddress.StreetAddress2 & " " & org.MailingAddress.City & " " & org.MailingAddress.ZipCode
        End If
        If org.ContactPerson IsNot Nothing Then
            orgVM.ContactPersons = org.ContactPerson.FullName
        End If
        orgVM.HasSystemSuggestedOrganization = _VisiableSystemIcon

        ' Example: with mapping {2: [A, B]}, an organization of referral type 2 lists A and B.
        ' Types missing from the mapping get no individuals.
        For Each type In _ReferralTypeIDswithIndividuals
            If type.Key = orgVM.ReferralType.ID Then
                For Each ind As Individual In type.Value
                    orgVM.Individuals.Add(ind)
                Next
            End If
        Next

        Return orgVM
    End Function
    ''' <summary>
    ''' Makes the select-all box match the organizations' own selections. Writing m_SelectAll
    ''' directly keeps the setter from pushing the value back onto every organization.
    ''' </summary>
    Private Sub CheckSelection()
        Dim selectedCount As Integer
        For Each org As OrganizationVM In m_ViewOrgResults
            If org.IsSelected Then selectedCount += 1
        Next

        ' Example: three organizations with two selected clears the box. An empty view gives 0 = 0
        ' and checks it.
        If selectedCount = m_ViewOrgResults.Count Then
            If Not SelectAll Then
                m_SelectAll = True
                RaisePropertyChanged("SelectAll")
            End If
        Else
            If SelectAll Then
                m_SelectAll = False
                RaisePropertyChanged("SelectAll")
            End If
        End If
    End Sub
    Private Sub OnOrganizationSelectionChanged()
        CheckSelection()
    End Sub
    Private Sub OnCancelButtonPressed()
    End Sub
    Public ReadOnly Property OpenHistoryPopupCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenHistoryPopup, Function(a) SecurityManager.HasAccess(10095, Not PageIsReadOnly)) 'View Referral History
        End Get
    End Property
    Public ReadOnly Property ReferralDeleteCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAssignedClassDelete, Function(a) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property AddIndividualCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAddIndividual, Function(a) Not PageIsReadOnly)

        End Get
    End Property
    Public ReadOnly Property RemoveIndividualCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnRemoveIndividual, Function(a) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property PrintReferralNotificationFormCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPrintReferralNotificationForm, Function(a) Not PageIsReadOnly)
        End Get
    End Property

    Private Sub OnAddIndividual(ByVal NavigateTo As Object)
        ' Runs only when an organization is selected. The previous duplicate error is cleared
        ' first, so it cannot stay visible after a successful add.
        If SelectedOrg IsNot Nothing Then
            ' Remove previous error message.
            ClearValidationErrors("IndividualIsExists")
            ' In suggested-only mode, an organization with exactly one suggested individual is
            ' added straight away, with no popup.
            If (SelectedOrg.Individuals.Count = 1 And m_IsOnlySystemSuggested = True) Then
                ' The same individual with the same organization is rejected, but the same
                ' individual may be referred to other organizations.
                If m_AddIndividualsToList.Any(Function(_I) (_I.IndividualId = SelectedOrg.Individuals.Item(0).ID) AndAlso (_I.OrganizationID = SelectedOrg.ID)) Then
                    AddValidationError("IndividualIsExists", StringTable.ReferralContact.IndividualIsExists, MessageType.Erratum)
                    Me.IsValidationErrorSummaryVisible = True
                Else
                    Dim ind As IndividualItem = (From _i In SelectedOrg.Individuals Select New IndividualItem(_i.FullName, _i.ID, True)).SingleOrDefault()

                    Dim al As New AddIndividualsToList(ind, SelectedOrg)
                    m_AddIndividualsToList.Add(al)
                    RaisePropertyChanged("AddIndividualsToList")
                End If
            Else

                ' The popup lists every living individual when nothing was suggested or
                ' suggested-only mode is off. Otherwise it lists only the suggested individuals.
                If SelectedOrg.Individuals.Count = 0 Or m_IsOnlySystemSuggested = False Then
                    AddIndividuals = New ShowIndividualsList(Family.LivingIndividuals, m_AddIndividualsToList, SelectedOrg.ID)
                Else
                    AddIndividuals = New ShowIndividualsList(SelectedOrg.Individuals, m_AddIndividualsToList, SelectedOrg.ID)

                End If

                Dim vm As New MessageBoxVM
                MessageBoxVM = vm
                AddIndividuals.MessageBoxVM = vm
                AddIndividuals.IndividualShowPopup = True
                AddIndividuals.PopupTitle = "Refer Individual(s) to " & SelectedOrg.ReferralType.Name & " Program"
                ' Subscribed each time a popup is created, on that new popup instance.
                AddHandler AddIndividuals.AddIndividualOKCoomand, AddressOf AddIndividualOKClicked
            End If

        End If

    End Sub
    Private Sub AddIndividualOKClicked()
        ' Each checked individual is paired with SelectedOrg as it is at OK time. Each Add fires
        ' CollectionChanged, which updates visibility and the dirty flag.
        For Each i As IndividualItem In AddIndividuals.IndividualItems
            If i.Checked Then
                Dim al As New AddIndividualsToList(i, SelectedOrg)
                m_AddIndividualsToList.Add(al)

            End If
        Next
        RaisePropertyChanged("AddIndividualsToList")
    End Sub

    Private Sub OnRemoveIndividual(ByVal NavigateTo As Object)
        ' Removal waits for the Yes answer in OnRemoveIndividualMessageBoxClosed.
        If Not Me.SelectedAddIndividualsToList Is Nothing Then
            ShowMessageBox(StringTable.ReferralContact.PromptMessages.ReferralDetailDeleteConfirmation,
                           "Delete Confirmation",
                           MessageBoxButton.YesNo,
                           MessageBoxImage.Question,
                           AddressOf OnRemoveIndividualMessageBoxClosed,
                           False)
        End If

    End Sub
    Private Sub OnPrintReferralNotificationForm(ByVal NavigateTo As Object)
        Dim CT As New Model.CommunicationType
        Dim referralTemplate As New CommunicationTemplate
        Dim CTCL As New List(Of CommunicationTemplateContent)
        ' Communication type 15 and template enum 35 are the fixed IDs used for this form. The
        ' same pair is written again when the form is printed.
        CT = Model.CommunicationType.GetCommunicationTypeByID(15)
        Dim TemplateEnumID As Integer
        Dim CTLIST As List(Of CommunicationTemplate) = CommunicationTemplate.GetCommunicationTemplatesByTemplateEnumID(35, CT.ID) '35 is the templateenumid for Referral

        ' The template is chosen by the communication type's TemplateManagerID. Case 1 takes a
        ' template with no local agency and no clinic, case 2 one for the current local agency
        ' without a clinic, and case 3 one for the current clinic. When nothing matches,
        ' referralTemplate is Nothing and is still passed to the mail merge.
        Select Case CT.TemplateManagerID
            Case 1
                referralTemplate = CTLIST.Where(Function(_temp) (Not _temp.LocalAgencyID.HasValue) And (Not _temp.ClinicID.HasValue)).FirstOrDefault
                CTCL = CommunicationTemplate.GetCommunicationTemplateContentList(TemplateEnumID)
            Case 2
                referralTemplate = CTLIST.Where(Function(_temp) _temp.LocalAgencyID = AppUser.SelectedLocalAgency.ID And (Not _temp.ClinicID.HasValue)).FirstOrDefault
                CTCL = CommunicationTemplate.GetCommunicationTemplateContentList(TemplateEnumID)
            Case 3
                referralTemplate = CTLIST.Where(Function(_temp) _temp.ClinicID = AppUser.SelectedClinicLocation.ID).FirstOrDefault
                CTCL = CommunicationTemplate.GetCommunicationTemplateContentList(TemplateEnumID)
        End Select
        Dim _CommunicationQueue As New CommunicationQueue
        ' The queue entry is built from the selected history entry, so a history row must be
        ' selected before printing.
        _CommunicationQueue.IndividualID = m_SelectedReferralHistory.ReferralContact.IndividualID
        _CommunicationQueue.CommunicationTypeID = CT.ID
        _CommunicationQueue.TemplateEnumID = 35
        _CommunicationQueue.ctCommunicationTemplateTypeID = Lookup.Lookup.Lookups.TemplateType.Clinic
        _CommunicationQueue.ClinicID = AppUser.SelectedClinicLocation.ID
        _CommunicationQueue.CommunicationSent = False
        If m_SelectedReferralHistory.Organization IsNot Nothing Then
            _CommunicationQueue.ReferredOrganizationID = m_SelectedReferralHistory.Organization.ID
        End If
        ' The mail merge returns XAML. It is kept in m_DocumentXAML because the printed handler
        ' stores it with the queue result.
        m_DocumentXAML = CommunicationModule.FamilyCommunicationMailMerge(_CommunicationQueue, referralTemplate, Nothing, Nothing, Nothing)

        Dim strReader As New StringReader(m_DocumentXAML) 'string xaml
        Dim xmlReader As XmlReader = XmlReader.Create(strReader)
        ' TryCast gives Nothing when the XAML root is not a FlowDocument, and that Nothing still
        ' goes to the preview.
        Dim doc As FlowDocument = TryCast(XamlReader.Load(xmlReader), FlowDocument)
        GetPrintPreviewTemplates = New PrintPreviewTemplate(doc)

        GetPrintPreviewTemplates.ShowPopup = True
        AddHandler GetPrintPreviewTemplates.NotificationPrinted, AddressOf OnPrintReferralNotificationFormPrinted

    End Sub
    Private Sub OnPrintReferralNotificationFormPrinted()
        ' Records that the form was printed: sent by mail only, dated today, with the outcome text
        ' "Printed" and the short date.
        Dim newCommunicationQueue As New CommunicationQueue
        newCommunicationQueue.ctCommunicationTemplateTypeID = Lookup.Lookup.Lookups.TemplateType.Clinic
        newCommunicationQueue.CommunicationTypeID = 15
        newCommunicationQueue.IndividualID = m_SelectedReferralHistory.ReferralContact.IndividualID
        newCommunicationQueue.FamilyID = m_SelectedReferralHistory.ReferralContact.Individual.FamilyID
        newCommunicationQueue.ClinicID = AppUser.SelectedClinicLocation.ID
        newCommunicationQueue.TemplateEnumID = 35
        newCommunicationQueue.CommunicationSent = True
        newCommunicationQueue.CommunicationSentDate = TormevoDate.Today
        newCommunicationQueue.CommunicationSentEmail = False
        newCommunicationQueue.CommunicationSentMail = True
        newCommunicationQueue.CommunicationSentPhone = False

        newCommunicationQueue.LastModifiedByAppUser = AppUser.LoggedInUser
        newCommunicationQueue.LastModifiedDate = TormevoDate.Today
        newCommunicationQueue.AutoDialerCallOutcome = "Printed " & TormevoDate.Today.Date.ToShortDateString

        Dim status As Boolean = CommunicationQueue.AddOrUpdateToCommunicationQueueResults(newCommunicationQueue, m_DocumentXAML)


    End Sub

    Private Sub OnRemoveIndividualMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Removes the entry selected when the dialog closes. The collection handler then
            ' updates visibility and the dirty flag.
            m_AddIndividualsToList.Remove(SelectedAddIndividualsToList)
            Me.RaisePropertyChanged("AddIndividualsToList")
        Else
            Return
        End If

    End Sub
    Private Sub OnAssignedClassDelete(ByVal NavigateTo As Object)
        ShowMessageBox(StringTable.ReferralContact.PromptMessages.ReferralDetailDeleteConfirmation,
                       "Delete Confirmation",
                       MessageBoxButton.YesNo,
                       MessageBoxImage.Question,
                       AddressOf OnDeleteMessageBoxClosed,
                       False)

    End Sub
    Private Sub OnDeleteMessageBoxClosed(ByVal e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
            ' Deletes from the store by ID, then removes the row from the in-memory history
            ' without reloading it.
            ReferralContact.DeleteReferralContactDetail(SelectedReferralHistory.ID)
            PostStatusMessage(String.Format(StringTable.ReferralContact.Notice.Deleted, SelectedReferralHistory.ReferralContact.Individual.FullName))
            ReferralContactHistory.Remove(SelectedReferralHistory)
            RaisePropertyChanged("ReferralContactHistory", "SelectedReferralHistory")
        Else
            Return
        End If
    End Sub
    Public Function Validate() As Boolean Implements ISavable.Validate

        Validate("AddIndividualsToList")

        ' The error summary is shown exactly when IsValid from ViewModelBase is False.
        Me.IsValidationErrorSummaryVisible = Not IsValid

        Return IsValid
    End Function
    Public Function Save() As Boolean Implements ISavable.Save
        If Not Validate() Then Return False

        ' One ReferralContact is made for each living individual with at least one pending
        ' referral. Pending entries for other individual IDs are ignored.
        Dim _ReferralContactListTobeSaved As List(Of ReferralContact) = New List(Of ReferralContact)

        'This is the formin the individuals and adding it to the referralcontact model. 
        '****************************************************************************

        For Each individual As Individual In Family.LivingIndividuals

            Dim _ReferralContact = New ReferralContact()
            _ReferralContact.ContactStaffAppUser = AppUser.LoggedInUser
            _ReferralContact.ContactDate = TormevoDate.Today

            'This is forming and adding it to referralcontact detail model
            Dim SelectedOrg = (From _Item In m_AddIndividualsToList Where _Item.IndividualId = individual.ID).ToList()

            If SelectedOrg IsNot Nothing AndAlso SelectedOrg.Count > 0 Then

                Dim _ReferralContactDetailList As List(Of Model.ReferralContactDetail) = New List(Of Model.ReferralContactDetail)()

                ' Each pending organization for the individual becomes a detail dated today, with
                ' the shared referral result. Example: A referred to organizations 10 and 12 and B
                ' to 10 gives two contacts, A with two details and B with one.
                For Each _Item In SelectedOrg
                    Dim _ReferralContactDetail As New Model.ReferralContactDetail
                    _ReferralContactDetail.NotificationDate = TormevoDate.Today
                    If Not m_ReferralContactDetail.ReferralResult Is Nothing Then
                        _ReferralContactDetail.ReferralResult = m_ReferralContactDetail.ReferralResult.ReferralResultModel
                    End If
                    _ReferralContactDetail.OrganizationID = _Item.OrganizationID

                    ' When comments are dirty, the first comment's text is saved as a new thread
                    ' for each detail, so every detail gets its own thread ID. At least one
                    ' comment item must exist.
                    If ThreadedCommentsVM.PageIsDirty = True Then    ' Begin Threading
                        Dim tc As New ThreadedComments
                        tc.CommentItems.Add(New CommentItem() With {.CommentText = ThreadedCommentsVM.CommentItems.Item(0).CommentText})
                        If tc.SaveCommentThread(False) = True Then
                            _ReferralContactDetail.CommentThreadID = tc.CommentThreadID
                        End If
                    End If
                    _ReferralContactDetailList.Add(_ReferralContactDetail)

                Next

                _ReferralContact.IndividualID = SelectedOrg.Item(0).IndividualId
                _ReferralContact.ReferralContactDetails = _ReferralContactDetailList

                _ReferralContactListTobeSaved.Add(_ReferralContact)
            End If

        Next

        ' All contacts are saved in one call. On failure nothing is cleared, so the pending list
        ' stays for a retry.
        Dim status As Boolean = ReferralContact.SaveReferralContact(_ReferralContactListTobeSaved)

        If status Then
            PostStatusMessage(StringTable.ReferralContact.PromptMessages.ReferralConatctDetailSave)
        Else
            PostStatusMessage(StringTable.ReferralContact.PromptMessages.ReferralConatctDetailSaveFail)
            Return False
        End If

        ' Clearing runs only after the save succeeded, which empties the pending list and
        ' the suggestions.
        ClearReferralContactDetail()

        PageIsDirty = False


        ' PageIsDirty was just cleared, so this returns the current validity.
        Return IsValid AndAlso Not PageIsDirty

    End Function
    Private Sub ClearReferralContactDetail()

        ' Setting the property to Nothing first lets bound views drop the old list before the
        ' field gets a fresh collection.
        If Me.AddIndividualsToList.Count > 0 Then
            Me.AddIndividualsToList = Nothing
        End If

        _SystemSuggestedReferralTypeIDs.Clear()
        _ReferralTypeIDswithIndividuals.Clear()

        m_ReferralContactDetail.ReferralRefusedReason = Nothing

        m_AddIndividualsToList = New ObservableCollection(Of AddIndividualsToList)
        ' The new collection needs the handler again, or AddIndividualsVisible and PageIsDirty
        ' would stop following it.
        AddHandler m_AddIndividualsToList.CollectionChanged, AddressOf OnAddIndividualsToListChanged
        UpdateHistory()

        'Threaded Comments clearing
        m_ThreadedCommentsVM = New ThreadedComments
        AddHandler m_ThreadedCommentsVM.CommentAdded, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentEdited, AddressOf NotifyThreadedCommentsUpdated
        AddHandler m_ThreadedCommentsVM.CommentDeleted, AddressOf NotifyThreadedCommentsUpdated
        RaisePropertyChanged("ThreadedCommentsVM")


    End Sub
    Private Sub UpdateHistory()
        ' A new collection replaces the old one on each call, so views see the change only through
        ' the PropertyChanged raised at the end.
        m_ReferralContactHistory = New ObservableCollection(Of ReferralContactDetail)
        Dim _ReferralContactHistory As IList(Of ReferralContact) = GetReferralContactHistory()

        For Each RC As ReferralContact In _ReferralContactHistory

            ' Flattens the history into one row per detail, each paired with its parent contact,
            ' in the order the store returns them.
            For Each RCD As Model.ReferralContactDetail In RC.ReferralContactDetails
                Dim tempItem As New ReferralContactDetail(RCD, RC)
                m_ReferralContactHistory.Add(tempItem)

            Next

        Next

        RaisePropertyChanged("ReferralContactHistory")

    End Sub
End Class
