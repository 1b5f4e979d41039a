Imports Tormevo.Model
Imports Tormevo.Framework
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Clinic.ViewModel.Lookup

Public Class VendorTerminate
    Inherits ViewModelBase


    Private m_Vendor As Tormevo.Model.Vendor
    Private m_VendorStatus As String
    Private m_SelectedVendorTerminationReason As Lookup.VendorTerminationReason
    Private m_VendorTerminationReasons As IEnumerable(Of VendorTerminationReason)
    Private m_EffectiveTerminationDate As Date?
    Private m_TerminationComment As String
    Private m_SelectedPath As String
    Private m_VendorTermination As Tormevo.Model.VendorTermination = Nothing
    Private m_ScanningDialogsVM As New ScanningDialogsControlVM()
    Private m_PageIsEnabled As Boolean = True
#Region "Accessible Properties"
    Public Property VendorStatus() As String
        Get
            Return m_VendorStatus
        End Get
        Set(ByVal value As String)
            m_VendorStatus = value
        End Set
    End Property
    ':: VendorTerminationReason - A Lookups.LookupBase object
    Public Property SelectedVendorTerminationReason() As Lookup.VendorTerminationReason
        Get
            Return m_SelectedVendorTerminationReason
        End Get
        Set(value As Lookup.VendorTerminationReason)
            m_SelectedVendorTerminationReason = value
            ' Clearing the selection never resets PageIsDirty. Only a non-null choice sets it.
            If Not value Is Nothing Then PageIsDirty = True
            RaisePropertyChanged("SelectedVendorTerminationReason")
            ' Any change removes the error summary from a failed save, and errors are checked
            ' again on the next OK.
            ClearAllValidationErrors()
        End Set
    End Property

    ':: VendorTerminationReasons - A collection of LookupBase objects
    Public Property VendorTerminationReasons() As IEnumerable(Of VendorTerminationReason)
        Get
            Return m_VendorTerminationReasons
        End Get
        Set(value As IEnumerable(Of VendorTerminationReason))
            m_VendorTerminationReasons = value
        End Set
    End Property

    ':: EffectiveTerminationDate - A Nullable(Of Date)
    Public Property EffectiveTerminationDate() As Date?
        Get
            Return m_EffectiveTerminationDate
        End Get
        Set(value As Date?)
            m_EffectiveTerminationDate = value
            If value.HasValue Then PageIsDirty = True
            RaisePropertyChanged("EffectiveTerminationDate")
            ClearAllValidationErrors()
        End Set
    End Property
    ':: Comment - A String
    Public Property TerminationComment() As String
        Get
            Return m_TerminationComment
        End Get
        Set(value As String)
            m_TerminationComment = value
            If (Not String.IsNullOrEmpty(value)) Then PageIsDirty = True
        End Set
    End Property
    ':: SelectedPath - A String
    Public Property SelectedPath() As String
        Get
            Return m_SelectedPath
        End Get
        Set(value As String)
            m_SelectedPath = value
        End Set
    End Property

    ''' <summary>
    ''' ViewModel for the File Scanning dialog. Allows scanning and saving the new termination documents
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>NOTE: Created a second ScanningDialogsControlVM because the view was sharing the ScanningDialogsControlVM between both the term view and 
    ''' any files associated with the parent vendor</remarks>

    Public Property ScanningDialogsVM() As ScanningDialogsControlVM
        Get
            Return m_ScanningDialogsVM
        End Get
        Set(value As ScanningDialogsControlVM)
            m_ScanningDialogsVM = value
        End Set
    End Property

    ''' <summary>
    ''' Page is read only if it was passed as read only.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' The page is read-only when either flag is set. ViewOnly keeps it read-only after a
            ' save even when m_PageIsReadOnly is false.
            Return m_PageIsReadOnly OrElse ViewOnly
        End Get
        Set(value As Boolean)
            m_PageIsReadOnly = value
            RaisePropertyChanged("PageIsReadOnly")
        End Set
    End Property

    ''' <summary>
    ''' ViewOnlyprovides a way to keep the page read only after a save while performing a VendorTerminationas the visibility of the view only flag is repectful of PageIsReadOnly, which is flippled between true and false before and after save.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private m_ViewOnly As Boolean
    Public Property ViewOnly As Boolean
        Get
            Return (m_ViewOnly)
        End Get
        Set(value As Boolean)
            m_ViewOnly = value
            RaisePropertyChanged("ViewOnly")
        End Set
    End Property
    Public Property PageIsEnabled As Boolean
        Get
            Return m_PageIsEnabled
        End Get
        Set(value As Boolean)
            m_PageIsEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Gets whether the view documents command is enabled.  A datagrid is in this dialog so the rest of the grids don't get a chance to check this.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewDocumentsCommandIsEnabled() As Boolean
        Get
            ' Enabled only when the termination has a document list with at least one entry.
            ' Nothing raises this automatically, so the scan and view callbacks raise it by hand.
            If (Not (m_VendorTermination Is Nothing)) AndAlso (Not (m_VendorTermination.ScannedDocuments Is Nothing)) AndAlso m_VendorTermination.ScannedDocuments.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


#End Region ' Accessible Properties

#Region " Construction "
    Public Sub New()
        ' -- set the values for a new vendor
        m_Vendor = VendorShell.CurrentVendor
        m_VendorTermination = New Tormevo.Model.VendorTermination
        ' Requires a current vendor whose current authorization and status are set. Otherwise this
        ' throws during construction.
        m_VendorStatus = m_Vendor.CurrentVendorAuthorization.VendorAuthorizationStatus.Name
        '' -- Setup reasons - Editting an existing Vendor
        Dim VendorTerminationReasons As IList(Of Tormevo.Model.Lookup.VendorTerminationReason) = Configuration.Current.VendorTerminationReasons.Where(Function(_VTR) _VTR.IsActive).ToList

        ' Only active reasons are offered. Each model item is wrapped in a lookup view-model item.
        m_VendorTerminationReasons = (VendorTerminationReasons.ConvertAll(Function(Item) New VendorTerminationReason(Item)))
        ' A new termination defaults to today. Saving it unchanged deactivates the portal users
        ' straight away.
        m_EffectiveTerminationDate = TormevoDate.Today()
        m_TerminationComment = ""
        m_SelectedPath = ""
        HelpLink = Help.Vendor_Termination()
    End Sub
    Public Sub New(ByVal VendorTer As Tormevo.Model.VendorTermination)
        m_Vendor = VendorShell.CurrentVendor
        m_VendorTermination = VendorTer
        m_VendorStatus = m_Vendor.CurrentVendorAuthorization.VendorAuthorizationStatus.Name
        '' -- Setup reasons - Editting an existing Vendor

        Dim VendorTerminationReasons As IList(Of Tormevo.Model.Lookup.VendorTerminationReason) = Configuration.Current.VendorTerminationReasons.Where(Function(_VTR) _VTR.IsActive).ToList
        m_VendorTerminationReasons = (VendorTerminationReasons.ConvertAll(Function(Item) New VendorTerminationReason(Item)))
        ' This goes through the property rather than the field, so a matching reason sets
        ' PageIsDirty on load. If the stored reason is no longer active, it is not in the list and
        ' nothing is selected. Two reasons with the same ID would make SingleOrDefault throw.
        SelectedVendorTerminationReason = m_VendorTerminationReasons.Where(Function(x) x.ID = VendorTer.lkVendorTerminationReasonID).SingleOrDefault()

        m_EffectiveTerminationDate = VendorTer.EffectiveTerminationDate
        m_TerminationComment = VendorTer.Comment
        HelpLink = Help.Vendor_Termination()
        ' An existing termination opens with the page disabled.
        Me.PageIsEnabled = False
    End Sub
#End Region ' Construction

#Region " Commands "

    ''' <summary>
    ''' Scans a document
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property BrowseForFileCommand() As ICommand
        Get
            ' A new command object is built on each read. CanViewScan is checked again every time.
            Return New RelayCommand(AddressOf OnScanCommand, AddressOf CanViewScan)
        End Get
    End Property

    '' OK
    Public ReadOnly Property OkCommand() As ICommand
        Get
            ' OK needs update access and a page that is not read-only. Browse only needs view
            ' access.
            Return New RelayCommand(AddressOf OnTerminateCommand, AddressOf CanEditVendor)
        End Get
    End Property

    '' Cancel
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelCommand)
        End Get
    End Property

    Public ReadOnly Property ViewDocumentsCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnViewDocumentsCommand)
        End Get
    End Property

#End Region ' Commands

#Region " Command Functionality "
    Private Sub OnScanCommand(param As Object)
        m_ScanningDialogsVM.AppPermissionCode = 10089

        ' Documents stay in memory until ConfirmTerminate saves the files, just before it saves
        ' the record.
        m_ScanningDialogsVM.OpenScannerDialog(m_VendorTermination.ScannedDocuments, AddressOf OnScanSaveButtonPressed, Nothing)
    End Sub
    Private Sub OnViewDocumentsCommand(param As Object)
        m_ScanningDialogsVM.OpenScannedDocumentsListDialog(m_VendorTermination.ScannedDocuments, AddressOf OnViewDocumentsSaveButtonPressed, Nothing)
    End Sub

    Private Sub OnScanSaveButtonPressed()
        PageIsDirty = True
        ' The scanner dialog adds into m_VendorTermination.ScannedDocuments, so the enabled state
        ' of View Documents has to be read again.
        RaisePropertyChanged("ViewDocumentsCommandIsEnabled")
    End Sub
    Private Sub OnViewDocumentsSaveButtonPressed()
        RaisePropertyChanged("ViewDocumentsCommandIsEnabled")
    End Sub
    ''! displays Verifescreen w/ fthe edditer for the parameters of Vendor
    Private Sub OnTerminateCommand(param As Object)
        ' The save runs only from the confirmation callback. Closing the box without Ok does
        ' nothing.
        ShowMessageBox(StringTable.Vendor.Confirmation.ConfirmTermination _
                       , "Confirm Termination", MessageBoxButton.OkCancel, MessageBoxImage.Question _
                       , New MessageBoxVM.AButtonPressedEventHandler(AddressOf ConfirmTerminate), False)
    End Sub

    '' back/cancel togo back to summary screen
    Private Sub OnCancelCommand(param As Object)

        '' Need to refresh the currently selected vendor from the database to undo any loaded changes before moving back
        m_Vendor = Tormevo.Model.Vendor.GetVendor((m_Vendor.ID))
        ' The vendor is reloaded and published before navigating back, so other views drop any
        ' unsaved edits and show what the database holds.
        EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(m_Vendor)
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub


    Private Sub ConfirmTerminate(ByVal ButtonPressed As MessageBoxButtonPressedEventArgs)
        If ButtonPressed.Result = MessageBoxResult.Ok Then 'Assumes yes = Cancel
            ' ValidateCheck counts every entry in ValidationErrors, so errors left from an earlier
            ' attempt must be cleared first or the save would fail again.
            ClearAllValidationErrors()

            ' If everything checks out...
            If ValidateCheck() Then

                ' -- set scope for VendorTermination property assignment...
                Dim VendorTerminationID As Integer = 0

                'Save any files that have been marked for save
                Services.FileService.Current.SaveFiles(m_VendorTermination.ScannedDocuments)

                ' -- assign selected values from form
                m_VendorTermination.VendorID = m_Vendor.ID
                ' ValidateCheck returning True means a reason is selected, so this cannot hit
                ' Nothing.
                m_VendorTermination.lkVendorTerminationReasonID = m_SelectedVendorTerminationReason.ID
                ' .Value cannot throw here, because validation already rejected a missing date.
                m_VendorTermination.EffectiveTerminationDate = m_EffectiveTerminationDate.Value
                m_VendorTermination.Comment = m_TerminationComment

                ' -- updates values from autofill
                m_VendorTermination.CreatedByAppUserID = AppUser.LoggedInUser.ID
                m_VendorTermination.CreatedDate = TormevoDateTime.Now
                m_VendorTermination.LastModifiedByAppUserID = AppUser.LoggedInUser.ID
                m_VendorTermination.LastModifiedDate = TormevoDateTime.Now
                ' -- attempt to save to database
                m_VendorTermination.ID = Tormevo.Model.VendorTermination.AddOrUpdateVendorTermination(m_VendorTermination, Not ProxyService.DisconnectedParameters.Online)

                ' -- * NOTE * -----------------------
                ' -- If all goes well, redirect. otherwise, propogate any errors
                ' -- * End * ------------------------

                ' Now we need to call a function that will update all vendor portal user's active flag from the appuser table to false
                If m_VendorTermination.ID > 0 AndAlso m_VendorTermination.EffectiveTerminationDate < TormevoDate.Today.AddDays(1.0) Then
                    ' The termination counts as in effect when its date falls before the start of
                    ' tomorrow. If today is the 10th, a date on the 10th or earlier deactivates
                    ' the portal users now, while the 11th leaves them active. The ID must also be
                    ' above zero, the value taken as a completed save.
                    Dim savesuccess As String = String.Format(StringTable.Vendor.InformationalMessages.SaveSuccess, "Vendor Termination")
                    TerminateVendorPortalUsers()
                    PageIsDirty = False
                    ' The success message is the same whether or not portal users were
                    ' deactivated.
                    PostStatusMessage(savesuccess)
                ElseIf m_VendorTermination.ID > 0 Then
                    Dim savesuccess As String = String.Format(StringTable.Vendor.InformationalMessages.SaveSuccess, "Vendor Termination")
                    PageIsDirty = False
                    PostStatusMessage(savesuccess)
                End If

                If m_VendorTermination.ID > 0 Then
                    PageIsDirty = False
                    ' The folder redirect runs only after a save that returned an ID above zero.
                    VendorShell.RedirectToFolder()
                End If
            Else  ' Errors present so display the error summary
                ' The page stays open with the errors shown, and nothing has been saved.
                IsValidationErrorSummaryVisible = True
            End If
        Else ' Cancel was pressed so do nothing
        End If
    End Sub
    Private Sub TerminateVendorPortalUsers()
        Dim vendorPortalAppUsers As List(Of VendorPortalAppUser) = VendorPortalAppUser.GetVendorPortalAppUsers(m_Vendor.ID, Nothing)
        For Each vp As VendorPortalAppUser In vendorPortalAppUsers
            ' Each user is updated by its own call. If one call fails, the users already processed
            ' stay deactivated and the termination record stays saved.
            VendorPortalAppUser.SetVendorPortalUserActiveFlag(False, vp.AppUserID)
        Next
    End Sub
    Private Sub ConfirmCancel(ByVal ButtonPressed As MessageBoxButtonPressedEventArgs)
        If ButtonPressed.Result = MessageBoxResult.Ok Then 'Assumes yes = Cancel
            m_Vendor = Tormevo.Model.Vendor.GetVendor((m_Vendor.ID))
            EventAggregatorservice.EventService.GetEvent(Of Events.Vendor.CurrentVendorChangedEvent).Publish(m_Vendor)
            EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorFolder")
        Else ' Cancel was pressed so do nothing
        End If
    End Sub
    ''' <summary>
    ''' Provides a way to run validation checks when needed.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ValidateCheck() As Boolean
        ' Is the Selected Vendor Termination Reason set?
        If IsNothing(m_SelectedVendorTerminationReason) Then
            ' The key matches the property name so the bound control shows the error. Raising
            ' PropertyChanged makes the binding check again.
            AddValidationError("SelectedVendorTerminationReason", StringTable.Vendor.ValidationErrorMessages.TerminationReasonRequired, MessageType.Erratum)
            RaisePropertyChanged("SelectedVendorTerminationReason")
        End If
        ' Is the Effective Termination Date set?
        If IsNothing(m_EffectiveTerminationDate) Then
            ' IsNothing is true for a Date? with no value.
            AddValidationError("EffectiveTerminationDate", StringTable.ValidationErrorMessages.DateRanges.StartRequired, MessageType.Erratum)
            RaisePropertyChanged("EffectiveTerminationDate")
        End If

        ' Return true for valid data
        If ValidationErrors.Count = 0 Then Return True Else Return False
    End Function

    Private Function CanViewScan() As Boolean
        Return SecurityManager.HasAccess(20123, Not PageIsReadOnly)
    End Function

    Private Function CanEditVendor() As Boolean
        Return SecurityManager.HasUpdateAccess(20123, Not PageIsReadOnly)
    End Function

#End Region ' Command Functionality
End Class
