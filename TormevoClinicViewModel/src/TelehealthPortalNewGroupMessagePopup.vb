' Drives a popup that composes one telehealth message for a state agency, a local agency or a
' clinic. Three location flags act as radio buttons. When one is set to True, its setter clears
' the other two backing flags, rebuilds the candidate list for that level from the logged-in
' user's locations and picks a default selection. Initialize, called from the constructor, chooses
' the starting level from AppUser.LocationContext. Send checks the text, takes the ID for the
' first True flag and raises NewTelehealthCommMessage before hiding the popup through ShowPopup;
' Cancel only hides it.
Imports Tormevo.Common
Imports Tormevo.Framework.ViewModel
Imports Tormevo.Model

Public Class TelehealthPortalNewGroupMessagePopup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Shared, so every instance of this popup reads and replaces one list;
    ''' GetAllClinicWorkLocationForUser and the state-wide setter both overwrite it.
    ''' </summary>
    Private Shared m_AllStateAgenciesForUser As List(Of StateAgencyVM)
    Private m_AllLocalAgenciesForUser As List(Of LocalAgencyVM)
    Private m_AllClinicsForUser As List(Of ClinicVM)
    Private m_SelectedStateAgency As StateAgencyVM
    Private m_SelectedLocalAgency As LocalAgencyVM
    Private m_SelectedClinic As ClinicVM
    Private m_IsLocationStateWide As Boolean
    Private m_IsLocationLocalAgency As Boolean
    Private m_IsLocationClinic As Boolean
    ''' <summary>
    ''' While this has no value, the clinic setter narrows the current clinic list by
    ''' SelectedLocalAgency; with a value, it fetches the vendor's available clinics instead.
    ''' </summary>
    Private Property HideUnassignedLocalAgencies As Boolean?

    Public Event NewTelehealthCommMessage(IsLocationStateWide As Boolean, IsLocationLocalAgency As Boolean, IsLocationClinic As Boolean, NewMessage As String, ID As Integer)

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property SendMessageCommand As System.Windows.Input.ICommand
        Get
            ' Send is disabled while PageIsReadOnly is True.
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public Property ViewDocumentSelected As String
    Public Property IsSaveEnabled As Boolean = True
    Public Property NewMessage As String

    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(value As Boolean)
            m_IsLocationStateWide = value
            ' The clinic radio follows whether a local agency is still chosen, whichever way the
            ' flag is set.
            IsClinicRadioEnabled = SelectedLocalAgency IsNot Nothing

            If m_IsLocationStateWide Then
                ' The other flags are cleared through their fields, not their setters, so no list
                ' reload runs for them.
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False

                ' The state list comes from LoggedInUser.StateAgencies, not the location tuple,
                ' and FirstOrDefault leaves the selection Nothing when the user has no state
                ' agency.
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
            End If

            RaisePropertyChanged("IsLocationStateWide", "IsStateSelectionEnabled", "LocalAgencies")
        End Set
    End Property

    Public ReadOnly Property IsAnySelected As Boolean
        Get
            ' True when any of the three selections is non-Nothing, whichever level flag is set.
            Return (m_SelectedClinic IsNot Nothing OrElse m_SelectedLocalAgency IsNot Nothing) OrElse m_SelectedStateAgency IsNot Nothing
        End Get
    End Property


    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsLocationLocalAgency = value
            ' The local agency can be picked from the list only by a state-wide user; in other
            ' contexts it stays fixed.
            IsLocalAgencySelectionEnabled = value AndAlso AppUser.LocationContext = LocationContext.StateWide
            If m_IsLocationLocalAgency Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False

                ' This reloads the user's agencies and narrows them to those of
                ' SelectedStateAgency, which must be set first.
                Dim tuple As Tuple(Of List(Of Model.Clinic), List(Of LocalAgency), List(Of StateAgency), List(Of Integer), List(Of Integer), List(Of Integer)) = AppUser.GetLoggedInUserLocations(AppUser.LoggedInUser.ID, True)
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(tuple.Item2).Where(Function(x) (x.LocalAgency.StateAgencyID = SelectedStateAgency.ID)).ToList

                If SelectedLocalAgency Is Nothing Then
                    ' Falls back to the app-wide local agency, wrapped in a new view model, so the
                    ' lookup below has an ID to match.
                    SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}
                End If

                If SelectedLocalAgency IsNot Nothing Then
                    ' Swaps the wrapper for the list entry with the same ID, so the bound list
                    ' shows it as selected; if nothing matches, this yields Nothing. Because this
                    ' goes through the setter, SelectedClinic is cleared each time.
                    SelectedLocalAgency = m_AllLocalAgenciesForUser.Where(Function(_LA) _LA.ID = SelectedLocalAgency.ID).FirstOrDefault

                    'The clinics are dependent on the LA VM, so we will do this here. Only a
                    'state-wide user can change the LA, so only then are the clinics reloaded.
                    If AppUser.LocationContext = LocationContext.StateWide Then m_AllClinicsForUser = ConvertToClinicVM(tuple.Item1)
                Else
                    SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault
                End If
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")
            End If

            IsClinicRadioEnabled = SelectedLocalAgency IsNot Nothing
            ' SelectedLocalAgency is named here because its own setter raises only
            ' IsClinicRadioEnabled and Clinics.
            RaisePropertyChanged("IsLocalAgencySelectionEnabled", "SelectedLocalAgency", "IsClinicRadioEnabled")
        End Set
    End Property

    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(value As Boolean)
            m_IsLocationClinic = value
            ' Clinic choice is enabled only while the flag is True and only for local-agency or
            ' state-wide users.
            IsClinicSelectionEnabled = value AndAlso (AppUser.LocationContext = LocationContext.LocalAgency Or AppUser.LocationContext = LocationContext.StateWide)

            If m_IsLocationClinic Then
                ' Going through the other setters with False skips their reload blocks but still
                ' recomputes IsClinicRadioEnabled and raises their notifications; the field writes
                ' after them repeat the clearing.
                IsLocationStateWide = False
                IsLocationLocalAgency = False
                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False

                If Not HideUnassignedLocalAgencies.HasValue Then
                    ' SelectedLocalAgency must be non-Nothing here. For example, with agency ID 17
                    ' only clinics whose LocalAgencyID is 17 remain. The current list is filtered,
                    ' so a later call starts from the already narrowed list.
                    m_AllClinicsForUser = m_AllClinicsForUser.Where(Function(x) x.Clinic.LocalAgencyID = SelectedLocalAgency.ID).ToList
                Else
                    Dim allClinicsForThisVendor As List(Of Model.Clinic) = AppUser.LoggedInUser.GetVendorAvailableLocalClinics(SecurityManager.HasAccess(200042, True), HideUnassignedLocalAgencies)
                    m_AllClinicsForUser = ConvertToClinicVM(allClinicsForThisVendor)
                End If



                ' When clinics exist, a missing selection is first filled through the setter. The
                ' backing field is then overwritten, without notification, with the entry matching
                ' AppUser.SelectedClinicLocation, or with the first entry when there is no app
                ' clinic. If no entry matches, the selection is Nothing.
                If m_AllClinicsForUser.Count > 0 Then
                    If SelectedClinic Is Nothing Then
                        SelectedClinic = New ClinicVM With {.Clinic = AppUser.SelectedClinicLocation}
                    End If
                    If AppUser.SelectedClinicLocation IsNot Nothing Then
                        m_SelectedClinic = m_AllClinicsForUser.Where(Function(_CL) _CL.ID = AppUser.SelectedClinicLocation.ID).FirstOrDefault
                    Else
                        m_SelectedClinic = m_AllClinicsForUser.FirstOrDefault
                    End If
                Else
                    ' With no clinics left, all three lists are reloaded from the user's locations
                    ' and the clinic selection is cleared.
                    GetAllClinicWorkLocationForUser()
                    m_SelectedClinic = Nothing
                End If
                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")
            End If

            ' SelectedClinic is not named here, so the field writes above raise no SelectedClinic
            ' notification.
            RaisePropertyChanged("IsClinicSelectionEnabled", "Clinics")
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            ' On the first read, while the shared list is still Nothing, all three lists are
            ' filled at once.
            If m_AllStateAgenciesForUser Is Nothing Then
                GetAllClinicWorkLocationForUser()
            End If
            Return m_AllStateAgenciesForUser
        End Get
    End Property

    Public ReadOnly Property LocalAgencies As List(Of LocalAgencyVM)
        Get
            ' LocalAgencies and Clinics return whatever the last setter or load left, which is
            ' Nothing before any load.
            Return m_AllLocalAgenciesForUser
        End Get
    End Property
    Public ReadOnly Property Clinics As List(Of ClinicVM)
        Get
            Return m_AllClinicsForUser
        End Get
    End Property
    Public Property SelectedStateAgency As StateAgencyVM
        Get
            Return m_SelectedStateAgency
        End Get
        Set(value As StateAgencyVM)
            m_SelectedStateAgency = value
            RaisePropertyChanged("SelectedStateAgency", "IsAnySelected")
        End Set
    End Property

    Public Property SelectedLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            m_SelectedLocalAgency = value

            ' Any change of local agency drops the clinic choice, which raises SelectedClinic and
            ' IsAnySelected through that setter; SelectedLocalAgency itself is not raised here.
            SelectedClinic = Nothing

            RaisePropertyChanged("IsClinicRadioEnabled", "Clinics")
        End Set
    End Property

    Public Property SelectedClinic() As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(ByVal Value As ClinicVM)
            m_SelectedClinic = Value
            RaisePropertyChanged("SelectedClinic", "IsAnySelected")
        End Set
    End Property


    ''' <summary>
    ''' These auto-properties raise no change notice of their own; the view sees new values only
    ''' when a setter names them in RaisePropertyChanged.
    ''' </summary>
    Public Property IsStateRadioEnabled As Boolean
    Public Property IsLocalAgencyRadioEnabled As Boolean
    Public Property IsClinicRadioEnabled As Boolean

    Public Property IsStateSelectionEnabled As Boolean

    Public Property IsLocalAgencySelectionEnabled As Boolean
    Public Property IsClinicSelectionEnabled As Boolean
#Region "Methods"

    Public Sub New()
        MyBase.New()
        Me.MessageBoxVM = New MessageBoxVM()
        Me.PageIsDirty = False
        Initialize()
    End Sub

    Private Sub OnSave(ByVal param As Object)
        Me.ClearAllValidationErrors()

        If String.IsNullOrWhiteSpace(Me.NewMessage) Then
            Me.AddValidationError("NewMessage", "Message Required", MessageType.Erratum)
            RaisePropertyChanged("NewMessage")
            Me.IsValidationErrorSummaryVisible = True
            Return
        End If

        ' idToUse stays 0 when no level flag is set or no clinic is selected at clinic level. In
        ' that case nothing is raised and the popup stays open. For example, a local agency with
        ' ID 17 produces the event (False, True, False, message, 17).
        Dim idToUse As Integer = 0

        ' The first True flag wins. A state or local agency selection must not be Nothing.
        If Me.IsLocationStateWide Then
            idToUse = Me.SelectedStateAgency.ID
        ElseIf Me.IsLocationLocalAgency Then
            idToUse = Me.SelectedLocalAgency.ID
        ElseIf Me.IsLocationClinic AndAlso Me.SelectedClinic IsNot Nothing Then
            idToUse = Me.SelectedClinic.ID
        End If

        If idToUse > 0 Then
            ' The setters keep at most one flag True, so the three flags in the event name the
            ' single level that the ID belongs to.
            RaiseEvent NewTelehealthCommMessage(Me.IsLocationStateWide, Me.IsLocationLocalAgency, Me.IsLocationClinic, Me.NewMessage, idToUse)
            'close pop up
            OnCancel(Nothing)
        End If


    End Sub

    Private Sub GetAllClinicWorkLocationForUser()
        ' Item1 holds clinics, Item2 local agencies and Item3 state agencies; the three integer
        ' lists are not used here. All three fields, including the shared state list, are replaced
        ' together.
        Dim tuple As Tuple(Of List(Of Model.Clinic), List(Of LocalAgency), List(Of StateAgency), List(Of Integer), List(Of Integer), List(Of Integer)) = AppUser.GetLoggedInUserLocations(AppUser.LoggedInUser.ID, True)
        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(tuple.Item3)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(tuple.Item2)
        m_AllClinicsForUser = ConvertToClinicVM(tuple.Item1)
    End Sub

    Private Sub OnCancel(ByVal Obj As Object)
        ClosePopup()
    End Sub

    Private Sub ClosePopup()
        ShowPopup = False
    End Sub

    Private Sub Initialize()

        ' Every radio and selection switch starts off; each context case below turns on only what
        ' that user may change.
        Me.IsSaveEnabled = True
        Me.IsStateRadioEnabled = False

        Me.IsStateSelectionEnabled = False

        Me.IsLocalAgencyRadioEnabled = False
        Me.IsLocalAgencySelectionEnabled = False

        Me.IsClinicRadioEnabled = False
        Me.IsClinicSelectionEnabled = False

        Me.SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}

        Select Case AppUser.LocationContext
            Case LocationContext.StateWide
                GetAllClinicWorkLocationForUser()
                ' The state-wide setter reloads the state list from LoggedInUser.StateAgencies and
                ' selects its first entry, replacing the selection made above.
                Me.IsLocationStateWide = True

                Me.IsLocalAgencyRadioEnabled = True
                Me.IsStateRadioEnabled = True

                ' Both flags are False by now because the state-wide setter cleared them, so list
                ' selection for these levels stays off.
                Me.IsLocalAgencySelectionEnabled = Me.IsLocationLocalAgency
                Me.IsClinicSelectionEnabled = Me.IsLocationClinic

            Case LocationContext.LocalAgency
                GetAllClinicWorkLocationForUser()

                Me.SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}
                Me.SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}
                ' The local-agency setter below does not reload this list, since the user is not
                ' state-wide. It does replace SelectedLocalAgency with the matching entry and
                ' clear SelectedClinic.
                m_AllClinicsForUser = ConvertToClinicVM(Me.SelectedLocalAgency.Clinics)

                Me.IsLocationLocalAgency = True
                Me.IsLocalAgencyRadioEnabled = True
                Me.IsClinicRadioEnabled = True
            Case LocationContext.Clinic
                GetAllClinicWorkLocationForUser()
                Me.SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}
                Me.SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}
                ' This is set after SelectedLocalAgency, whose setter clears it. The clinic setter
                ' then keeps this non-Nothing choice and swaps it for the list entry matching
                ' AppUser.SelectedClinicLocation.
                Me.SelectedClinic = New ClinicVM With {.Clinic = AppUser.SelectedClinicLocation}

                Me.IsLocationClinic = True

                ' Clinic users cannot switch level or clinic, so both switches stay off after the
                ' setter runs.
                Me.IsClinicRadioEnabled = False
                Me.IsClinicSelectionEnabled = False

        End Select


    End Sub

    ''' <summary>
    ''' Wraps each model in a view model one to one, keeping the order; an empty input gives an
    ''' empty list. The two functions below do the same for local agencies and clinics.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(ByVal StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)

        Dim output As New List(Of StateAgencyVM)
        For Each item As StateAgency In StateAgencies
            Dim temp As New StateAgencyVM With {.StateAgency = item}
            output.Add(temp)
        Next

        Return output
    End Function

    Private Function ConvertToLocalAgencyVM(ByVal LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)

        Dim output As New List(Of LocalAgencyVM)
        For Each item As LocalAgency In LocalAgencies
            Dim temp As New LocalAgencyVM()
            temp.LocalAgency = item
            output.Add(temp)
        Next

        Return output
    End Function

    Private Function ConvertToClinicVM(ByVal Clinics As IList(Of Model.Clinic)) As List(Of ClinicVM)

        Dim output As New List(Of ClinicVM)
        For Each item As Model.Clinic In Clinics
            Dim temp As New ClinicVM()
            temp.Clinic = item
            output.Add(temp)
        Next

        Return output
    End Function

#End Region

End Class
