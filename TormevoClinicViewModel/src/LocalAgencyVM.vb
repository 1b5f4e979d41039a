' Wraps a local agency model and a regional area transport in two bindable view models that expose
' the same member names, so either can fill a list of agencies with their clinics. Both build
' their clinic rows lazily as ClinicVM objects and cache them, and both track a selected clinic
' and an expanded flag whose shared event fires for every instance. Their edit command re-reads
' the chosen clinic through a search call, wraps the first hit in CreateAndMaintainClinic and
' publishes a navigation message. Equality and hashing use ID only, so these objects can key sets
' and dictionaries.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.EventAggregatorService

Public Class LocalAgencyVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Most members below read this model without a null check, so it must be set before they are
    ''' used; only ID and LocalAgencyName fall back, to 0 and an empty string, when it is Nothing.
    ''' </summary>
    Public Property LocalAgency As Tormevo.Model.LocalAgency
    Public Property ID As Integer
        Get
            If LocalAgency IsNot Nothing Then Return LocalAgency.ID
            Return 0
        End Get
        Set(value As Integer)
            LocalAgency.ID = value
        End Set
    End Property
    Public Property LocalAgencyName As String
        Get
            If LocalAgency IsNot Nothing Then Return LocalAgency.LocalAgencyName
            Return String.Empty
        End Get
        Set(value As String)
            LocalAgency.LocalAgencyName = value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt on every read from the model; for example AlternateId "12" and name "North" give "12
    ''' - North".
    ''' </summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return LocalAgency.AlternateId & " - " & LocalAgency.LocalAgencyName
        End Get
    End Property
    ''' <summary>
    ''' Each read wraps the model's current list in a new read-only view, so later additions to that
    ''' list show through it; the list itself must be set, as the ReadOnlyCollection constructor
    ''' rejects Nothing.
    ''' </summary>
    Public ReadOnly Property Clinics As ReadOnlyCollection(Of Model.Clinic)
        Get
            Return New ReadOnlyCollection(Of Model.Clinic)(LocalAgency.Clinics)
        End Get
    End Property
    Public Property StateAgency As Tormevo.Model.StateAgency
        Get
            Return LocalAgency.StateAgency
        End Get
        Set(value As Tormevo.Model.StateAgency)
            LocalAgency.StateAgency = value
        End Set
    End Property
    ''' <summary>
    ''' Checks the address wrapper and then its inner address before asking for the formatted text,
    ''' so a missing level gives an empty string.
    ''' </summary>
    Public ReadOnly Property PhysicalAddress As String
        Get
            If LocalAgency.PhysicalAddress Is Nothing Then Return String.Empty
            If LocalAgency.PhysicalAddress.Address Is Nothing Then Return String.Empty
            Return LocalAgency.PhysicalAddress.Address.GetFullAddress
        End Get
    End Property
    ''' <summary>
    ''' Reads the contact person's primary phone, whereas TelephoneNumber reads the agency's own
    ''' phone.
    ''' </summary>
    Public ReadOnly Property PrimaryTelephone As String
        Get
            If LocalAgency.ContactPerson IsNot Nothing AndAlso LocalAgency.ContactPerson.PrimaryTelephone IsNot Nothing Then
                Return LocalAgency.ContactPerson.PrimaryTelephone.Number
            End If
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property ContactPersonName As String
        Get
            If LocalAgency.ContactPerson IsNot Nothing Then
                If LocalAgency.ContactPerson.Person IsNot Nothing Then
                    Return LocalAgency.ContactPerson.Person.FirstName & " " & LocalAgency.ContactPerson.Person.LastName
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property TelephoneNumber As String
        Get
            If LocalAgency.Telephone IsNot Nothing Then
                If LocalAgency.Telephone.Phone IsNot Nothing Then
                    Return LocalAgency.Telephone.Phone.Number
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public ReadOnly Property AlternateId As String
        Get
            Return LocalAgency.AlternateId
        End Get
    End Property
    ''' <summary>
    ''' Cache for LocalAgencyClinics; it stays Nothing until the model has at least one clinic, and
    ''' once filled it is never rebuilt, so clinics added to the model later do not appear here.
    ''' </summary>
    Dim m_LocalAgencyClinics As ObservableCollection(Of ClinicVM)
    Public ReadOnly Property LocalAgencyClinics As ObservableCollection(Of ClinicVM)
        Get

            If m_LocalAgencyClinics Is Nothing Then
                Dim _CL As List(Of Model.Clinic) = LocalAgency.Clinics
                ' With no clinic list, or an empty one, the getter returns Nothing rather than an
                ' empty collection and tries again on the next read, so bindings must accept
                ' Nothing.
                If _CL Is Nothing Then Return m_LocalAgencyClinics
                If _CL IsNot Nothing AndAlso _CL.Count > 0 Then
                    ' Each model clinic gets its own new ClinicVM; because the collection is
                    ' cached, later reads hand out these same instances.
                    m_LocalAgencyClinics = New ObservableCollection(Of ClinicVM)(_CL.Select(Function(_Item)
                                                                                                Return New ClinicVM(_Item)
                                                                                            End Function))
                End If

            End If
            Return m_LocalAgencyClinics
        End Get
    End Property
    Dim m_SelectedClinic As ClinicVM
    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            ' Raises a change notice on every assignment, even when the same clinic is set again.
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property

    Private m_IsExpanded As Boolean = False

    ''' <summary>
    ''' Shared, so one handler hears the change of every instance; it carries no arguments, so a
    ''' handler cannot tell which row changed.
    ''' </summary>
    Protected Friend Shared Event ExpandedRowChanged()

    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
            Me.RaisePropertyChanged("IsExpanded")
            ' Raised after PropertyChanged on every set, including a set to the value already
            ' held.
            RaiseEvent ExpandedRowChanged()
        End Set
    End Property

    ''' <summary>
    ''' Leaves LocalAgency Nothing, so only ID and LocalAgencyName are usable until a model is
    ''' assigned.
    ''' </summary>
    Sub New()
    End Sub
    Sub New(LocalAgency As Tormevo.Model.LocalAgency)
        Me.LocalAgency = LocalAgency
    End Sub

    ''' <summary>
    ''' A new RelayCommand is built on each read; its CanExecute checks only the user's access, not
    ''' the parameter, so OnEditClinic does its own checks.
    ''' </summary>
    Public ReadOnly Property EditClinicCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditClinic),
                                    Function(param As Object) SecurityManager.HasAccess(60046, True))
        End Get
    End Property

    ''' <summary>
    ''' The parameter is the clinic row the command was invoked with; it becomes SelectedClinic, and
    ''' nothing further happens unless the user has access to that clinic.
    ''' </summary>
    Private Sub OnEditClinic(param As Object)

        If param IsNot Nothing Then
            SelectedClinic = param
            If SelectedClinic IsNot Nothing AndAlso SelectedClinic.UserHasAccess = True Then
                ' Re-reads the clinic through the search by its ID rather than editing
                ' SelectedClinic's own model, and uses only the first match; no match ends the
                ' command without any message.
                Dim listClinic As List(Of Model.Clinic) = Tormevo.Model.Clinic.GetLocalAgencySearchClinicsByCriteria(Nothing, SelectedClinic.ID, Nothing, 60045)
                If listClinic IsNot Nothing AndAlso listClinic.Count > 0 Then

                    ' The two Boolean arguments are True, False here, while RegionalAreaVM passes
                    ' False, True; CreateAndMaintainClinic is what reads them.
                    Dim vm As New CreateAndMaintainClinic(listClinic(0), True, False)
                    Dim NavMsg As NavMgrNavigationPayload = New NavMgrNavigationPayload()
                    NavMsg.View = "CreateAndMaintainClinic"
                    NavMsg.ViewModel = vm
                    ' Navigation is published on the shared event aggregator as a payload naming
                    ' the view and carrying the new view model, for whatever navigation manager
                    ' subscribes.
                    EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish((NavMsg))

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Because ID reads 0 when no model is held, two instances built with the parameterless
    ''' constructor compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not TypeOf obj Is LocalAgencyVM Then Return False

        Dim ReportItem As LocalAgencyVM = obj
        Return ReportItem.ID = Me.ID

    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same ID that Equals compares, so equal instances always share a hash code.
        Return Me.ID.GetHashCode
    End Function

End Class


''' <summary>
''' Presents a regional area through the same members as LocalAgencyVM, taking LocalAgencyName and
''' DisplayName from the area's name and display name; members an area has no value for return empty
''' strings.
''' </summary>
Public Class RegionalAreaVM
    Inherits ViewModelBase

    Public Property LocalAgency As Tormevo.Model.LocalAgency
        Get
            Return New Tormevo.Model.LocalAgency()
        End Get
        Set(value As Tormevo.Model.LocalAgency)
        End Set
    End Property
    Public Property ID As Integer
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.ID
            Return 0
        End Get
        Set(value As Integer)
            ' Setters need a regional area, which the parameterless constructor leaves
            ' Nothing away from a clinic in one.
            m_RegionalArea.ID = value
        End Set
    End Property
    Public Property LocalAgencyName As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.Name
            Return String.Empty
        End Get
        Set(value As String)
            m_RegionalArea.Name = value
        End Set
    End Property
    Public ReadOnly Property DisplayName As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.DisplayName
            Return String.Empty
        End Get
    End Property
    ''' <summary>
    ''' Builds a fresh list on every read with one clinic lookup per ID, in the area's ID order;
    ''' LocalAgencyClinics caches its wrapped result, so this runs again only while that cache is
    ''' empty.
    ''' </summary>
    Public ReadOnly Property Clinics As ReadOnlyCollection(Of Model.Clinic)
        Get
            Dim listClinic As List(Of Model.Clinic) = New List(Of Model.Clinic)
            If m_RegionalArea IsNot Nothing Then
                For Each item In m_RegionalArea.ClinicIDs
                    Dim clinic As Model.Clinic = Model.Clinic.GetClinic(item)
                    listClinic.Add(clinic)
                Next
            End If
            Return New ReadOnlyCollection(Of Model.Clinic)(listClinic)
        End Get
    End Property
    Public Property StateAgency As Tormevo.Model.StateAgency
        Get
            Return New Tormevo.Model.StateAgency
        End Get
        Set(value As Tormevo.Model.StateAgency)
        End Set
    End Property
    Public ReadOnly Property PhysicalAddress As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.PhysicalAddressString
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property PrimaryTelephone As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.TelephoneNumber
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property ContactPersonName As String
        Get
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property TelephoneNumber As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.TelephoneNumber
            Return String.Empty
        End Get
    End Property
    Public ReadOnly Property AlternateId As String
        Get
            If m_RegionalArea IsNot Nothing Then Return m_RegionalArea.AlternateId
            Return String.Empty
        End Get
    End Property
    Dim m_LocalAgencyClinics As ObservableCollection(Of ClinicVM)
    Public ReadOnly Property LocalAgencyClinics As ObservableCollection(Of ClinicVM)
        Get

            If m_LocalAgencyClinics Is Nothing Then

                Dim _CL = Clinics

                ' Clinics always returns a collection, so an area with no clinic IDs is what
                ' leaves the cache Nothing, and each later read queries again.
                If _CL Is Nothing Then Return m_LocalAgencyClinics
                If _CL IsNot Nothing AndAlso _CL.Count > 0 Then
                    m_LocalAgencyClinics = New ObservableCollection(Of ClinicVM)(_CL.Select(Function(_Item)
                                                                                                Return New ClinicVM(_Item)
                                                                                            End Function))
                End If
            End If
            Return m_LocalAgencyClinics
        End Get
    End Property
    Dim m_SelectedClinic As ClinicVM
    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic")
        End Set
    End Property


    Public ReadOnly Property StartDate As String
        Get
            If m_RegionalArea Is Nothing Then Return String.Empty
            Return m_RegionalArea.EffectiveStartDate
        End Get
    End Property

    Public ReadOnly Property EndDate As String
        Get
            If m_RegionalArea Is Nothing Then Return String.Empty
            Return m_RegionalArea.EffectiveEndDate
        End Get
    End Property

    Private m_IsExpanded As Boolean = False

    Protected Friend Shared Event ExpandedRowChanged()

    Public Property IsExpanded As Boolean
        Get
            Return m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            m_IsExpanded = value
            Me.RaisePropertyChanged("IsExpanded")
            RaiseEvent ExpandedRowChanged()
        End Set
    End Property

    ''' <summary>
    ''' The regional area of the clinic signed in at, in effect today ("Maintain regional areas" of
    ''' the menu); none away from a clinic or when the clinic is in none.
    ''' </summary>
    Sub New()
        ' SelectedStateAgency.ID is read whenever a clinic is selected, so a state agency must be
        ' selected as well; of that agency's areas in effect today, the first whose ClinicIDs
        ' holds the clinic's ID is kept.
        If Tormevo.Model.AppUser.SelectedClinicLocation IsNot Nothing Then
            m_RegionalArea = Tormevo.Model.RegionalArea.GetRegionalAreaAssociations(Tormevo.Model.AppUser.SelectedStateAgency.ID, Tormevo.Model.TormevoDate.Today).
                FirstOrDefault(Function(_Area) _Area.ClinicIDs.Contains(Tormevo.Model.AppUser.SelectedClinicLocation.ID))
        End If
    End Sub

    ''' <summary>
    ''' Every getter checks this for Nothing; the setters do not.
    ''' </summary>
    Private m_RegionalArea As Tormevo.Model.RegionalAreaTransport
    Sub New(RegionalArea As Tormevo.Model.RegionalAreaTransport)
        m_RegionalArea = RegionalArea
    End Sub

    ''' <summary>
    ''' Same gate as LocalAgencyVM: a new command per read, enabled by the same access check.
    ''' </summary>
    Public ReadOnly Property EditClinicCommand() As ICommand
        Get
            Return New RelayCommand(New Action(Of Object)(AddressOf OnEditClinic),
                                    Function(param As Object) SecurityManager.HasAccess(60046, True))
        End Get
    End Property

    Private Sub OnEditClinic(param As Object)

        If param IsNot Nothing Then
            SelectedClinic = param
            If SelectedClinic IsNot Nothing AndAlso SelectedClinic.UserHasAccess = True Then
                ' Same re-read and first-match rule as the local agency version; only the flags
                ' passed to CreateAndMaintainClinic differ.
                Dim listClinic As List(Of Model.Clinic) = Tormevo.Model.Clinic.GetLocalAgencySearchClinicsByCriteria(Nothing, SelectedClinic.ID, Nothing, 60045)
                If listClinic IsNot Nothing AndAlso listClinic.Count > 0 Then

                    Dim vm As New CreateAndMaintainClinic(listClinic(0), False, True)
                    Dim NavMsg As NavMgrNavigationPayload = New NavMgrNavigationPayload()
                    NavMsg.View = "CreateAndMaintainClinic"
                    NavMsg.ViewModel = vm
                    EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish((NavMsg))

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Equal by ID alone, so with no area held both sides read 0 and match.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        If Not TypeOf obj Is RegionalAreaVM Then Return False

        Dim ReportItem As RegionalAreaVM = obj
        Return ReportItem.ID = Me.ID

    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Me.ID.GetHashCode
    End Function

End Class
