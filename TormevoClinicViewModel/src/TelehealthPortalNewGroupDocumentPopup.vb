' Backs a popup for adding a telehealth document. The user picks a file, describes it and chooses
' whether it applies state-wide, to a local agency or to a clinic. The constructor starts from the
' logged-in user's location context and sets the location flags and selections. Those flag setters
' then reload and filter the agency and clinic lists and overwrite each other's backing fields.
' Browsing checks the file against a configured size limit before storing its name and path.
' Saving reads the file into a TelehealthCommDocument, hands it to listeners through
' NewDocumentAdded with the chosen location ID, and hides the popup.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework

Public Class TelehealthPortalNewGroupDocumentPopup
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Shared, so a list loaded by one popup instance is visible to every other instance; the
    ''' StateAgencies getter reloads it only while it is Nothing.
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
    Private m_documentDescription As String

    ''' <summary>
    ''' Nothing in this class assigns this, so it only matters if it gains a value; IsLocationClinic
    ''' picks its clinic source by whether it has one.
    ''' </summary>
    Private Property HideUnassignedLocalAgencies As Boolean?

    ''' <summary>
    ''' The three flags tell listeners which kind of location ID holds: a state agency, local agency
    ''' or clinic ID, chosen in OnSave.
    ''' </summary>
    Public Event NewDocumentAdded(IsLocationStateWide As Boolean, IsLocationLocalAgency As Boolean, IsLocationClinic As Boolean, NewDocument As TelehealthCommDocument, ByVal ID As Integer)

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            ' A new command object is built on every read of the property.
            Return New RelayCommand(Sub(obj) OnCancel(obj))
        End Get
    End Property

    Public ReadOnly Property SaveDocumentCommand() As ICommand
        Get
            ' Save is available only while the page is not read-only.
            Return New RelayCommand(Sub(obj) OnSave(obj), Function(canExecute) Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property BrowseToFileCommand() As ICommand
        Get
            Return New Microsoft.Practices.Composite.Presentation.Commands.DelegateCommand(Of Object)(AddressOf OnBrowseToFileCommand)
        End Get
    End Property
    Public Property IsSaveEnabled As Boolean = True
    Public Property UploadFilePath As String
    Public Property UploadFileName As String
    Public Property Comments As String
    Public Property IsImportant As Boolean

    Public Property DocumentDescription As String
        Get
            Return m_documentDescription
        End Get
        Set(value As String)
            m_documentDescription = value
            RaisePropertyChanged("DocumentDescription")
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

    ''' <summary>
    ''' PageIsDirty is reset before Initialize so the setters run during setup start from a clean
    ''' page.
    ''' </summary>
    Sub New()
        PageIsDirty = False
        Initialize()
    End Sub

    Public Sub ClearUploadObj()
        UploadFilePath = String.Empty
        UploadFileName = String.Empty
        RaisePropertyChanged("UploadFileName", "UploadFilePath")
    End Sub

    ''' <summary>
    ''' Shows a file dialog, rejects files over the configured size with a validation error, and
    ''' otherwise records the file's name and full path.
    ''' </summary>
    Protected Sub OnBrowseToFileCommand(ByVal param As Object)

        Dim fDialog As System.Windows.Forms.OpenFileDialog = New System.Windows.Forms.OpenFileDialog

        ' Cleared before the dialog opens, so cancelling or choosing a file that is too large
        ' leaves no file selected and Save then reports "File Required".
        ClearUploadObj()

        With fDialog
            .Filter = "Allowed Types|*.doc;*.docx;*.pdf;*.jpg;*.jpeg;*.png"
            .Title = UploadFileName
            .CheckFileExists = True
            .CheckPathExists = True
        End With

        Dim dRes As System.Windows.Forms.DialogResult = fDialog.ShowDialog()
        If (dRes = System.Windows.Forms.DialogResult.OK) Then

            Dim fInfo As IO.FileInfo = New IO.FileInfo(fDialog.FileName)
            ' With no configured limit, Integer.MaxValue is used, which in practice accepts any
            ' file.
            Dim maxFileSizeInKB As Integer = SystemConfiguration.Current.MaxPDFFileSizeKB.GetValueOrDefault(Integer.MaxValue)
            Dim sMaxSize As String = (maxFileSizeInKB / 1000).ToString("N2")
            ' CLng widens before multiplying so the default limit does not overflow. With a 5000
            ' KB limit, the cut-off is 5,000,000 bytes and sMaxSize is "5.00".
            If fInfo.Length > CLng(maxFileSizeInKB) * 1000 Then

                ' Decimal.Divide keeps the fraction, so a 2,500,000 byte file shows as
                ' "2.50", in megabytes as the message states.
                Dim attemptedMB As String = Decimal.Divide(fInfo.Length, 1000000).ToString("N2")
                Dim sMsg As String = String.Format(StringTable.Scanner.ValidationErrorMessages.PDFFileSizeTooLarge, attemptedMB, sMaxSize)
                AddValidationError("UploadFileName", sMsg, MessageType.Erratum)
                RaisePropertyChanged("UploadFileName")
                IsValidationErrorSummaryVisible = True
                Exit Sub

            Else
                UploadFileName = System.IO.Path.GetFileName(fDialog.FileName)
                UploadFilePath = System.IO.Path.GetFullPath(fDialog.FileName)

                Dim newPage As New TwainScanPage
                newPage.LocalFileLocation = fDialog.FileName

                RaisePropertyChanged("UploadFileName")

            End If

        Else 'user did not select a file
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Starts with all location radios and selection boxes disabled, then enables only what the
    ''' user's location context allows.
    ''' </summary>
    Private Sub Initialize()

        IsSaveEnabled = True

        'default: no radio buttons or selection boxes for locations are enabled
        IsStateRadioEnabled = False
        IsStateSelectionEnabled = False

        IsLocalAgencyRadioEnabled = False
        IsLocalAgencySelectionEnabled = False

        IsClinicRadioEnabled = False
        IsClinicSelectionEnabled = False

        SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}

        'set radio buttons depending on the current user's location
        Select Case AppUser.LocationContext
            Case LocationContext.StateWide
                ' Loads the user's state, local agency and clinic lists before any flag setter
                ' filters them.
                GetAllClinicWorkLocationForUser()

                ' The setter replaces the state list with the logged-in user's state agencies,
                ' selects the first, and clears the other two flags, so the two selection-enabled
                ' lines below both get False.
                IsLocationStateWide = True

                IsLocalAgencyRadioEnabled = True
                IsStateRadioEnabled = True

                'enable selection boxes as appropriate for the initial
                'location radio button selection
                IsLocalAgencySelectionEnabled = IsLocationLocalAgency
                IsClinicSelectionEnabled = IsLocationClinic

            Case LocationContext.LocalAgency
                GetAllClinicWorkLocationForUser()

                SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}
                ' Set before any clinic work, because the SelectedLocalAgency setter also clears
                ' SelectedClinic.
                SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}

                ' Narrows the clinic list to the selected local agency's own clinics.
                m_AllClinicsForUser = ConvertToClinicVM(SelectedLocalAgency.Clinics)

                ' The setter keeps only local agencies under SelectedStateAgency and re-finds the
                ' current agency in that list by ID.
                IsLocationLocalAgency = True

                IsLocalAgencyRadioEnabled = True
                IsClinicRadioEnabled = True

            Case LocationContext.Clinic
                GetAllClinicWorkLocationForUser()

                SelectedStateAgency = New StateAgencyVM With {.StateAgency = AppUser.SelectedStateAgency}
                SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}
                ' Set after the local agency, since setting SelectedLocalAgency would clear it
                ' again.
                SelectedClinic = New ClinicVM With {.Clinic = AppUser.SelectedClinicLocation}

                ' The setter runs the other two flag setters with False, and those recompute
                ' IsClinicRadioEnabled; the explicit False lines below come after so their values
                ' are the ones kept.
                IsLocationClinic = True

                'allow no further changes to be made if the current user is a clinic-level user
                IsClinicRadioEnabled = False
                IsClinicSelectionEnabled = False

        End Select


    End Sub

    ''' <summary>
    ''' Wraps each model in a view model, in input order; an empty list gives an empty result.
    ''' </summary>
    Private Function ConvertToStateAgencyVM(StateAgencies As IList(Of StateAgency)) As List(Of StateAgencyVM)

        Dim result As New List(Of StateAgencyVM)()
        For Each sa In StateAgencies
            Dim saVM = New StateAgencyVM With {.StateAgency = sa}
            result.Add(saVM)
        Next

        Return result

    End Function

    Private Function ConvertToLocalAgencyVM(LocalAgencies As IList(Of LocalAgency)) As List(Of LocalAgencyVM)

        Dim result As New List(Of LocalAgencyVM)()
        For Each la In LocalAgencies
            Dim laVM = New LocalAgencyVM
            laVM.LocalAgency = la
            result.Add(laVM)
        Next

        Return result

    End Function

    Private Function ConvertToClinicVM(Clinics As IList(Of Global.Tormevo.Model.Clinic)) As List(Of ClinicVM)

        Dim result As List(Of ClinicVM) = New List(Of ClinicVM)()
        For Each cl In Clinics
            Dim clVM = New ClinicVM
            clVM.Clinic = cl
            result.Add(clVM)

        Next

        Return result

    End Function

    Public Property IsStateRadioEnabled As Boolean

    Public Property IsLocalAgencyRadioEnabled As Boolean

    Public Property IsClinicRadioEnabled As Boolean

    Public Property IsStateSelectionEnabled As Boolean

    Public Property IsLocalAgencySelectionEnabled As Boolean

    Public Property IsClinicSelectionEnabled As Boolean

    ''' <summary>
    ''' Validates the file and description, picks a location ID, raises NewDocumentAdded and closes
    ''' the popup.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)

        ' Clears earlier errors first so only the current attempt's problems are shown.
        ClearAllValidationErrors()

        Try

            If Not (String.IsNullOrWhiteSpace(UploadFilePath)) AndAlso Not (String.IsNullOrWhiteSpace(UploadFileName)) AndAlso Not (String.IsNullOrWhiteSpace(DocumentDescription)) Then

                Dim IDLocVal As Integer = 0
                ' The flags are checked in this order, so if more than one were set the state-wide
                ' ID would win. For example, with only IsLocationLocalAgency set and local agency
                ' ID 14 selected, listeners get (False, True, False, document, 14).
                If IsLocationStateWide Then
                    IDLocVal = SelectedStateAgency.ID
                ElseIf IsLocationLocalAgency Then
                    IDLocVal = SelectedLocalAgency.ID
                ElseIf IsLocationClinic AndAlso SelectedClinic IsNot Nothing Then
                    IDLocVal = SelectedClinic.ID
                End If


                ' When no location flag is set, no clinic is selected at clinic level or the
                ' chosen ID is zero, nothing is saved, no error is shown and the popup stays open.
                If IDLocVal > 0 Then

                    ' The file is read in full at save time from the stored path, so it must still
                    ' exist and be readable then.
                    Dim mStream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(UploadFilePath))
                    Dim arrBytes As Byte() = mStream.ToArray()

                    Dim NewTelehealthCommDocument As New TelehealthCommDocument With {.Description = DocumentDescription, .DocumentContent = arrBytes, .Comments = Comments, .DocumentName = UploadFileName, .IsImportant = IsImportant}

                    RaiseEvent NewDocumentAdded(IsLocationStateWide, IsLocationLocalAgency, IsLocationClinic, NewTelehealthCommDocument, IDLocVal)

                    ' Both calls only set ShowPopup to False.
                    OnCancel(Nothing)

                    ClosePopup()

                End If

            Else

                ' Each missing piece gets its own error, so a blank file and a blank description
                ' both appear in the summary.
                If String.IsNullOrWhiteSpace(UploadFilePath) Or String.IsNullOrWhiteSpace(UploadFileName) Then
                    AddValidationError("UploadFileName", "File Required", MessageType.Erratum)
                End If

                If String.IsNullOrWhiteSpace(DocumentDescription) Then
                    AddValidationError("DocumentDescription", "Document Description Required", MessageType.Erratum)
                End If


                ' Raised for all three so bound fields refresh their error display.
                RaisePropertyChanged("UploadFileName", "UploadFilePath", "DocumentDescription")

                IsValidationErrorSummaryVisible = True

            End If

        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Reloads the user's locations. The tuple gives clinics, local agencies and state agencies as
    ''' its first three items; the three integer lists are not used here.
    ''' </summary>
    Private Sub GetAllClinicWorkLocationForUser()

        Dim UserCaseloads As Tuple(Of List(Of Global.Tormevo.Model.Clinic), List(Of LocalAgency), List(Of StateAgency), List(Of Integer), List(Of Integer), List(Of Integer)) = AppUser.GetLoggedInUserLocations(AppUser.LoggedInUser.ID, True)

        m_AllStateAgenciesForUser = ConvertToStateAgencyVM(UserCaseloads.Item3)
        m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(UserCaseloads.Item2)
        m_AllClinicsForUser = ConvertToClinicVM(UserCaseloads.Item1)
    End Sub
    Private Sub OnCancel(ByVal Obj As Object)
        ClosePopup()
    End Sub

    Private Sub ClosePopup()
        ShowPopup = False
    End Sub

    Public ReadOnly Property StateAgencies As List(Of StateAgencyVM)
        Get
            ' Loads on first read if the shared list is still empty.
            If m_AllStateAgenciesForUser Is Nothing Then GetAllClinicWorkLocationForUser()

            Return m_AllStateAgenciesForUser
        End Get
    End Property

    ''' <summary>
    ''' Can be Nothing until Initialize or a location setter has loaded it.
    ''' </summary>
    Public ReadOnly Property LocalAgencies As List(Of LocalAgencyVM)
        Get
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

    ''' <summary>
    ''' Setting True selects the first of the user's state agencies and clears the clinic and local
    ''' agency flags. It writes their backing fields directly, so their setters' side effects do not
    ''' run.
    ''' </summary>
    Public Property IsLocationStateWide As Boolean
        Get
            Return m_IsLocationStateWide
        End Get
        Set(value As Boolean)
            m_IsLocationStateWide = value

            'return the state back to program start
            IsClinicRadioEnabled = (SelectedLocalAgency IsNot Nothing)

            If m_IsLocationStateWide = True Then
                m_IsLocationClinic = False
                m_IsLocationLocalAgency = False
                m_AllStateAgenciesForUser = ConvertToStateAgencyVM(AppUser.LoggedInUser.StateAgencies)
                SelectedStateAgency = m_AllStateAgenciesForUser.FirstOrDefault()


                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")

            End If

            RaisePropertyChanged("IsLocationStateWide", "IsStateSelectionEnabled", "LocalAgencies")

        End Set
    End Property

    ''' <summary>
    ''' True when any one of the three selections is present; the state agency and clinic setters
    ''' raise change notices for it.
    ''' </summary>
    Public ReadOnly Property IsAnySelected As Boolean
        Get
            Return (m_SelectedClinic IsNot Nothing) OrElse (m_SelectedLocalAgency IsNot Nothing) OrElse (m_SelectedStateAgency IsNot Nothing)

        End Get

    End Property

    ''' <summary>
    ''' Setting True reloads the user's local agencies, keeps those under SelectedStateAgency and
    ''' tries to keep the current agency by ID. Example: with state ID 3 and agencies under states 3
    ''' and 7, only those under 3 remain.
    ''' </summary>
    Public Property IsLocationLocalAgency As Boolean
        Get
            Return m_IsLocationLocalAgency
        End Get
        Set(value As Boolean)
            m_IsLocationLocalAgency = value

            ' The local agency box can be changed only by a state-wide user.
            IsLocalAgencySelectionEnabled = value AndAlso (AppUser.LocationContext = Global.Tormevo.Model.LocationContext.StateWide)

            If m_IsLocationLocalAgency = True Then
                m_IsLocationClinic = False
                m_IsLocationStateWide = False

                'refresh local agencies list
                Dim UserCaseloads As Tuple(Of List(Of Global.Tormevo.Model.Clinic), List(Of LocalAgency), List(Of StateAgency), List(Of Integer), List(Of Integer), List(Of Integer)) = AppUser.GetLoggedInUserLocations(AppUser.LoggedInUser.ID, True)
                m_AllLocalAgenciesForUser = ConvertToLocalAgencyVM(UserCaseloads.Item2)
                ' Filtering reads SelectedStateAgency.ID, so a state agency must be selected
                ' before this flag is set.
                m_AllLocalAgenciesForUser = (From x In m_AllLocalAgenciesForUser Where x.LocalAgency.StateAgencyID = SelectedStateAgency.ID).ToList()

                If SelectedLocalAgency Is Nothing Then SelectedLocalAgency = New LocalAgencyVM With {.LocalAgency = AppUser.SelectedLocalAgency}

                If SelectedLocalAgency IsNot Nothing Then
                    ' If the current agency's ID is not in the filtered list, the selection
                    ' becomes Nothing, and the clinic radio below is then disabled.
                    SelectedLocalAgency = (From _LA In m_AllLocalAgenciesForUser Where _LA.ID = SelectedLocalAgency.ID).FirstOrDefault()

                    ' Only a state-wide user can change the local agency, so only then are the
                    ' user's clinics reloaded for the clinic setter to filter again.
                    If AppUser.LocationContext = Global.Tormevo.Model.LocationContext.StateWide Then m_AllClinicsForUser = ConvertToClinicVM(UserCaseloads.Item1)
                Else
                    SelectedLocalAgency = m_AllLocalAgenciesForUser.FirstOrDefault()
                End If

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedStateAgency")

            End If

            'return the state back to program start
            IsClinicRadioEnabled = (SelectedLocalAgency IsNot Nothing)

            RaisePropertyChanged("IsLocalAgencySelectionEnabled", "SelectedLocalAgency", "IsClinicRadioEnabled")
        End Set
    End Property

    ''' <summary>
    ''' Setting True narrows the clinic list and selects a clinic, preferring the user's current
    ''' clinic location.
    ''' </summary>
    Public Property IsLocationClinic As Boolean
        Get
            Return m_IsLocationClinic
        End Get
        Set(value As Boolean)
            m_IsLocationClinic = value
            ' Clinic users get the clinic fixed; local agency and state-wide users may choose.
            IsClinicSelectionEnabled = value AndAlso (AppUser.LocationContext = Global.Tormevo.Model.LocationContext.LocalAgency Or AppUser.LocationContext = Global.Tormevo.Model.LocationContext.StateWide)

            If m_IsLocationClinic Then
                IsLocationStateWide = False
                IsLocationLocalAgency = False

                m_IsLocationLocalAgency = False
                m_IsLocationStateWide = False

                If Not HideUnassignedLocalAgencies.HasValue Then
                    ' Filters the current list rather than a fresh one. Example: clinics under
                    ' local agencies 14 and 20 with agency 14 selected leaves only 14's.
                    m_AllClinicsForUser = (From x In m_AllClinicsForUser Where x.Clinic.LocalAgencyID = SelectedLocalAgency.ID).ToList()
                Else
                    Dim availableClinics As List(Of Global.Tormevo.Model.Clinic) = AppUser.LoggedInUser.GetVendorAvailableLocalClinics(SecurityManager.HasAccess(200042, True), HideUnassignedLocalAgencies)
                    m_AllClinicsForUser = ConvertToClinicVM(availableClinics)

                End If

                If m_AllClinicsForUser.Count > 0 Then

                    ' Sets a placeholder through the setter, so SelectedClinic and IsAnySelected
                    ' notices are raised. The lines below then write the field directly and raise
                    ' no notice for the final choice.
                    If SelectedClinic Is Nothing Then SelectedClinic = New ClinicVM With {.Clinic = AppUser.SelectedClinicLocation}

                    If AppUser.SelectedClinicLocation IsNot Nothing Then
                        ' Gives Nothing if the user's current clinic is not in the narrowed list.
                        m_SelectedClinic = (From _CL In m_AllClinicsForUser Where _CL.ID = AppUser.SelectedClinicLocation.ID).FirstOrDefault()
                    Else
                        m_SelectedClinic = m_AllClinicsForUser.FirstOrDefault()
                    End If

                Else
                    ' With no matching clinics, the full clinic list is restored and nothing is
                    ' selected.
                    GetAllClinicWorkLocationForUser()
                    m_SelectedClinic = Nothing
                End If

                ClearValidationErrors("SelectedClinic")
                ClearValidationErrors("SelectedLocalAgency")
                ClearValidationErrors("SelectedStateAgency")

            End If

            ' Raises Clinics so the clinic box rebinds to the narrowed or restored list.
            RaisePropertyChanged("IsClinicSelectionEnabled", "Clinics")

        End Set

    End Property

    Public Property SelectedLocalAgency As LocalAgencyVM
        Get
            Return m_SelectedLocalAgency
        End Get
        Set(value As LocalAgencyVM)
            ' Each change clears the clinic, so a clinic from another agency cannot stay selected.
            ' This setter does not raise SelectedLocalAgency itself; IsLocationLocalAgency raises
            ' it.
            m_SelectedLocalAgency = value
            SelectedClinic = Nothing
            RaisePropertyChanged("IsClinicRadioEnabled", "Clinics")
        End Set
    End Property

    Public Property SelectedClinic As ClinicVM
        Get
            Return m_SelectedClinic
        End Get
        Set(value As ClinicVM)
            ' Raises IsAnySelected because it depends on this value.
            m_SelectedClinic = value
            RaisePropertyChanged("SelectedClinic", "IsAnySelected")
        End Set
    End Property

End Class
