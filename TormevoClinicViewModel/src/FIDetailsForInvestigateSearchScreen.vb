' Backs a details screen for one food instrument. Each constructor stores the instrument, plus an
' optional vendor and reconciliation exception, and then calls Initialize. Initialize loads the
' rejection flag, the detail lines, the transaction and override histories, the signature image
' and signer, and the vendor, and it decides whether voiding is offered. Most display properties
' read the selected instrument or query related records on each get; a few cache the result in a
' private field. Voiding starts from SaveCommand, which opens a ConfirmVoidFI popup whose
' PopupClosed callback runs OnVoidFI; PageIsReadOnly and IsVoidFIVisible decide whether the
' commands can run.
Option Explicit On


''' <summary>
''' ViewModelBase supplies HelpLink, PageIsReadOnly and RaisePropertyChanged, which every notifying
''' setter here uses so that bound views refresh.
''' </summary>
Public Class FIDetailsForInvestigateSearchScreen
    Inherits ViewModelBase

#Region "Member Variables"
    Private m_SignedBy As String
    Private m_SignatureImagePath As System.Windows.Media.Imaging.BitmapImage
    Private m_Vendor As Model.Vendor
    Private m_IsPopupClose As Boolean
    Private m_IsPopupResultValid As Boolean
    Private m_ShowPopup As Boolean
    Private m_SelectedFoodInstrument As Model.FoodInstrument
    ''' <summary>
    ''' Created at declaration, so FoodIntrumentDetail is not Nothing unless its setter assigns
    ''' Nothing; Initialize clears and refills this same collection in place.
    ''' </summary>
    Private m_ObservableFoodInstrumentDetail As New ObjectModel.ObservableCollection(Of FoodInstrumentDetailVM)
    Private m_ConfirmVoidFIVM As ConfirmVoidFI
    Private m_ButtonVisibility As Boolean
    Private m_IsFIDetailsAvailable As Boolean
    Private m_NTERuleDescription As String
    Private m_TransactionHistory As ObjectModel.ObservableCollection(Of TransactionHistoryVM)
    Private m_ForcePayments As ObjectModel.ObservableCollection(Of ForcePaymentVM)
    Private m_IsTrasactionHistoryVisible As Boolean
    Private m_IsForcePaymentVisible As Boolean
    Private m_ImageVisibility As Boolean
    ''' <summary>
    ''' Defaults to True, and Initialize changes it only when a real instrument was passed in, so a
    ''' screen built with Nothing keeps the Void button visible.
    ''' </summary>
    Private m_IsVoidFIVisible As Boolean = True
    Private m_FIRejected As Boolean
    ''' <summary>
    ''' Cache for the FamilyID getter. An empty or Nothing value counts as not cached, so the lookup
    ''' runs again on the next get.
    ''' </summary>
    Private m_FamilyWicId As String
    Private m_ParentGuardianName As String
    ''' <summary>
    ''' Filled together with m_PeerGroupID by the PeerGroupID getter; PeerGroupName reads it right
    ''' after calling that getter.
    ''' </summary>
    Private m_pg As Model.PeerGroup
    Private m_PeerGroupID As Nullable(Of Integer)
    Private m_CheckImagePopupVM As CheckImagePopupVM
    Private m_ReconciliationExcpetionFI As Model.FoodInstrumentReconciliationException
    ''' <summary>
    ''' Chooses what OnCancel does: publish a navigate-back event, or just close the popup.
    ''' </summary>
    Private m_shouldNavigateBack As Boolean
    Private m_VoidFIParentVM As VoidFI
    ''' <summary>
    ''' Set to True at the end of every Initialize run, whichever branch was taken.
    ''' </summary>
    Private m_AllowVoid As Boolean
    Private m_ClinicName As String
    ''' <summary>
    ''' Holds the last agency name found by LocalAgencyName; a failed lookup leaves the earlier
    ''' value in place.
    ''' </summary>
    Private _localAgencyName As String = Nothing
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves m_shouldNavigateBack False, so cancel closes the popup instead of navigating.
    ''' </summary>
    Public Sub New(_SelectedFoodInstrument As Model.FoodInstrument)
        m_SelectedFoodInstrument = _SelectedFoodInstrument

        MyBase.HelpLink = Help.Food_Instrument_Details

        Initialize()
    End Sub

    ''' <summary>
    ''' Sets the field before Initialize runs, but OnCancel reads the flag only when it is invoked,
    ''' so a later change through the property still takes effect.
    ''' </summary>
    Public Sub New(_SelectedFoodInstrument As Model.FoodInstrument, shouldNavigateBack As Boolean)
        m_SelectedFoodInstrument = _SelectedFoodInstrument
        m_shouldNavigateBack = shouldNavigateBack

        MyBase.HelpLink = Help.Food_Instrument_Details

        Initialize()
    End Sub

    ''' <summary>
    ''' A vendor passed here makes Initialize skip its own vendor lookup; passing Nothing lets
    ''' Initialize resolve the vendor from the instrument's VendorID.
    ''' </summary>
    Public Sub New(ByVal vendor As Model.Vendor, ByVal FoodInstr As Model.FoodInstrument, Optional ByVal ExceptionFI As Model.FoodInstrumentReconciliationException = Nothing)
        m_Vendor = vendor
        m_SelectedFoodInstrument = FoodInstr
        m_ReconciliationExcpetionFI = ExceptionFI

        MyBase.HelpLink = Help.Food_Instrument_Details

        Initialize()
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' The constructors must set m_SelectedFoodInstrument (and m_Vendor, when given) before calling
    ''' this. The first three flags are set through their properties so that bound views get change
    ''' notifications.
    ''' </summary>
    Private Sub Initialize()
        ButtonVisibility = True
        IsFIDetailsAvailable = True

        FIRejected = False

        ' An empty instrument takes the place of Nothing so that the many getters that dereference
        ' m_SelectedFoodInstrument keep working; in that case nothing is loaded.
        If m_SelectedFoodInstrument Is Nothing Then
            m_SelectedFoodInstrument = New Model.FoodInstrument
        Else
            'Here we are hiding or showing the Void Button base on where the user came from to the Fi Details Screen
            'If the user uses the Search Allowance Screen, then the Void button should be hidden, but if the user comes from the FI Inventory, it should be visible
            'To know if the FI comes from the Search Allowance Screen or FI Inventory, one of the properties of the FI Inventory is used called ctFICreationStatusID
            'We know the user comes from FI Inventory if the SctFICreationStatusID is other than 4,5,6,7,8. 
            Dim rejectedFI As Model.FoodInstrumentRejection = Model.FoodInstrumentRejection.GetFoodInstrumentRejectionByFoodInstrumentID(m_SelectedFoodInstrument.ID)
            ' FIRejected turns on only when a rejection record exists for this instrument ID.
            If rejectedFI IsNot Nothing Then
                FIRejected = True
            End If
            Dim fid As List(Of Model.FoodInstrumentDetail) = Model.FoodInstrumentDetail.GetFoodInstrumentDetailsByFoodInstrument(m_SelectedFoodInstrument.ID)
            ' History is matched on serial number, not ID. Each item is added through the
            ' TransactionHistory getter, which creates the collection on first use.
            Dim Trans As List(Of Model.FoodInstrumentReconciliationException) = Model.FoodInstrumentReconciliationException.GetFIReconciliationExceptionBySerialNumber(m_SelectedFoodInstrument.SerialNumber)
            For Each item As Model.FoodInstrumentReconciliationException In Trans
                Dim transaction As New TransactionHistoryVM(item)
                TransactionHistory.Add(transaction)
            Next
            Dim forcePaymentList As List(Of Model.FoodInstrumentOverrideWithVendor) = Model.FoodInstrument.GetOverrideHistory(m_SelectedFoodInstrument.ID)
            ' The field is replaced directly, bypassing the read-only ForcePayments property,
            ' which is why the notification further down has to be raised by hand.
            m_ForcePayments = New ObjectModel.ObservableCollection(Of ForcePaymentVM)
            ' False when the list is Nothing or empty; for example, three overrides give True and
            ' load three ForcePaymentVM rows.
            IsForcePaymentVisible = forcePaymentList IsNot Nothing AndAlso forcePaymentList.Count > 0

            If forcePaymentList IsNot Nothing AndAlso forcePaymentList.Count > 0 Then
                For Each item As Model.FoodInstrumentOverrideWithVendor In forcePaymentList
                    Dim force As New ForcePaymentVM(item)
                    m_ForcePayments.Add(force)
                Next
                ' Raised only when rows were added, because an empty replacement collection looks
                ' the same to the view.
                RaisePropertyChanged("ForcePayments")
            End If

            If FoodIntrumentDetail IsNot Nothing Then
                FoodIntrumentDetail.Clear()
            End If
            ' The start date defaults to today and the end date to now; each is replaced by the
            ' instrument's FirstUseDate or IssuedDate when that has a value. Both are passed to
            ' every detail row.
            Dim fistartdate = Model.TormevoDate.Today
            If m_SelectedFoodInstrument.FirstUseDate.HasValue Then
                fistartdate = m_SelectedFoodInstrument.FirstUseDate.Value
            End If
            Dim fienddate = Model.TormevoDateTime.Now
            If m_SelectedFoodInstrument.IssuedDate.HasValue Then
                fienddate = m_SelectedFoodInstrument.IssuedDate.Value
            End If
            ' One view-model row per detail record, in the order the lookup returned them.
            For Each detail As Model.FoodInstrumentDetail In fid
                FoodIntrumentDetail.Add(New FoodInstrumentDetailVM(detail, fistartdate, fienddate))
            Next


            ' Or evaluates every comparison, but the result is simply membership in that set of
            ' status IDs. An ID outside the set, such as 3, shows the button only while the
            ' instrument is not expired; an expired one hides it.
            If m_SelectedFoodInstrument.ctFICreationStatusID = 4 Or m_SelectedFoodInstrument.ctFICreationStatusID = 6 Or m_SelectedFoodInstrument.ctFICreationStatusID = 8 Or m_SelectedFoodInstrument.ctFICreationStatusID = 7 Or m_SelectedFoodInstrument.ctFICreationStatusID = 5 Then
                IsVoidFIVisible = False
            Else
                If Not m_SelectedFoodInstrument.IsExpired() Then
                    IsVoidFIVisible = True
                Else
                    IsVoidFIVisible = False
                End If
            End If

            ' The signature is loaded only when the instrument has a SignatureID.
            If m_SelectedFoodInstrument.SignatureID IsNot Nothing Then
                Dim sign As Model.Signature = [Model].Signature.GetSignaturebyId(m_SelectedFoodInstrument.SignatureID.Value)
                ' Both calls sit in one Try, so a failure in GetSignatureImage also leaves
                ' SignedBy unset. The Catch publishes an informational status message and
                ' Initialize goes on to the vendor lookup.
                Try
                    SignatureImagePath = GetSignatureImage(sign)
                    SignedBy = GetSignatureSignedBy(sign)
                Catch ex As Exception
                    Dim args = New Events.StatusMessageEventArgs("Signature file was not found!", Events.StatusMessageTypeEnum.Informational)
                    EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent)().Publish(args)
                End Try

            End If

            ' With no VendorID the vendor stays Nothing; VendorWICID then returns an empty string
            ' and VendorName returns Nothing.
            If m_Vendor Is Nothing Then
                m_Vendor = If(m_SelectedFoodInstrument.VendorID Is Nothing, Nothing, Model.DataServicesFactory.GetVendorDataservice().GetVendor(m_SelectedFoodInstrument.VendorID.Value))
            End If
        End If
        m_AllowVoid = True
    End Sub
    ''' <summary>
    ''' Shared, so it needs no screen instance. It asks the file service to fetch the signature file
    ''' into isolated storage, copies the bytes into memory, decodes them as a bitmap and then
    ''' deletes the local copy.
    ''' </summary>
    Public Shared Function GetSignatureImage(SignatureObj As Model.Signature) As System.Windows.Media.Imaging.BitmapImage
        Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()
        bitmap.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.None
        bitmap.CreateOptions = System.Windows.Media.Imaging.BitmapCreateOptions.IgnoreImageCache
        ' The same storage handle is used to open the file and later to delete it.
        Dim ioFile = Framework.FileStorage.GetIsolatedStorageFile()
        Dim fileExists As Boolean = Services.FileService.Current.GetFile(Of Model.Signature)(SignatureObj)
        ' When the file service reports no file, the open is given a Nothing path and throws. The
        ' exception leaves this method before the delete and reaches the caller; Initialize
        ' catches it.
        Using stream As IO.IsolatedStorage.IsolatedStorageFileStream = ioFile.OpenFile(If(fileExists, SignatureObj.LocalFilePath, Nothing), IO.FileMode.Open)
            Dim bin As Byte() = New Byte(CInt(stream.Length)) {}
            stream.Read(bin, 0, bin.Length)
            ' The file stream closes at End Using and the file is deleted afterward, so the bitmap
            ' reads from this MemoryStream, which stays open, instead of from the file.
            Dim stmBitmap As System.IO.MemoryStream = New System.IO.MemoryStream(bin)
            bitmap.BeginInit()
            bitmap.StreamSource = stmBitmap
            bitmap.EndInit()
        End Using
        ' Runs only after a successful read, and only when a local path exists.
        If Not String.IsNullOrEmpty(SignatureObj.LocalFilePath) Then
            ioFile.DeleteFile(SignatureObj.LocalFilePath)
        End If
        Return bitmap
    End Function

    ''' <summary>
    ''' The first ID that has a value wins, in this order: parent or guardian, then proxy, then
    ''' staff. A signature with both a ProxyID and a StaffID shows the proxy's first and last name.
    ''' Staff appear by user name, and with no ID set the result is an empty string.
    ''' </summary>
    Public Shared Function GetSignatureSignedBy(SignatureObj As Model.Signature) As String
        Dim signedByText As String = System.String.Empty
        If SignatureObj.ParentGuardianCareTakerID.HasValue Then
            Dim pgct As Model.ParentGuardianCareTaker = Model.Family.GetParentGuardianCareTaker(SignatureObj.ParentGuardianCareTakerID.Value)
            signedByText = "Signed by: " + pgct.FirstName + " " + pgct.LastName
        ElseIf SignatureObj.ProxyID.HasValue Then
            Dim proxy As Model.Proxy = Model.Family.GetProxy(SignatureObj.ProxyID.Value)
            signedByText = "Signed by: " + proxy.FirstName + " " + proxy.LastName
        ElseIf SignatureObj.StaffID.HasValue Then
            Dim staff As Model.AppUser = Model.AppUser.GetUser(SignatureObj.StaffID.Value)
            signedByText = "Signed by: " + staff.UserName
        End If
        Return signedByText
    End Function

    ''' <summary>
    ''' Uses the same order of precedence as GetSignatureSignedBy but writes SignedBy directly. When
    ''' no ID is set, SignedBy keeps its previous value instead of becoming empty.
    ''' </summary>
    Private Sub PopulateSignedByInfo(signature As Model.Signature)

        Dim BasicInfoSectionHeader As String = System.String.Empty
        Dim signedByText As String = System.String.Empty
        If signature.ParentGuardianCareTakerID.HasValue Then
            Dim pgct As Model.ParentGuardianCareTaker = Model.Family.GetParentGuardianCareTaker(signature.ParentGuardianCareTakerID.Value)
            Me.SignedBy = "Signed by: " + pgct.FirstName + " " + pgct.LastName
        ElseIf signature.ProxyID.HasValue Then
            Dim proxy As Model.Proxy = Model.Family.GetProxy(signature.ProxyID.Value)
            Me.SignedBy = "Signed by: " + proxy.FirstName + " " + proxy.LastName
        ElseIf signature.StaffID.HasValue Then
            Dim staff As Model.AppUser = Model.AppUser.GetUser(signature.StaffID.Value)
            Me.SignedBy = "Signed by: " + staff.UserName
        End If
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        If shouldNavigateBack Then
            ' The parent view model travels as the event payload, so the receiver knows which
            ' screen to return to.
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(VoidFIParentVM)
        Else
            ' Sets the field and raises the notification itself, which has the same effect as
            ' going through the ShowPopup setter.
            m_ShowPopup = False
            RaisePropertyChanged("ShowPopup")
        End If
    End Sub

    Private Sub OnOk(ByVal e As MessageBoxButtonPressedEventArgs)

    End Sub

    ''' <summary>
    ''' A new ConfirmVoidFI is built on each press, and nothing happens unless it reports
    ''' CanShowPopup. The screen's MessageBoxVM is reused, or created when missing, and shared with
    ''' the popup. PopupClosed is wired before ShowPopup turns on, so the callback is in place when
    ''' the popup closes.
    ''' </summary>
    Private Sub onSave(value As Object)
        Dim vm As New ConfirmVoidFI(m_SelectedFoodInstrument, False)
        If vm.CanShowPopup Then
            MessageBoxVM = If(MessageBoxVM, New MessageBoxVM)
            vm.MessageBoxVM = MessageBoxVM
            ConfirmVoidVM = vm
            ConfirmVoidVM.PopupClosed = Sub()
                                            OnVoidFI()
                                        End Sub
            ConfirmVoidVM.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the EBT popup and returns True only when at least one pair is an unrecoverable
    ''' failure. A Nothing list, or a list with only recoverable results, returns False and shows
    ''' nothing.
    ''' </summary>
    Private Function ShowEBTResponses(Of T)(pairs As List(Of Model.EBTRequestResponsePair(Of T))) As Boolean
        If pairs IsNot Nothing AndAlso pairs.Any(Function(r) Model.EBTRequestResponsePairExtensions.IsUnrecoverableFailure(r)) Then
            ResponseMessagePopup = New EBTResponseMessagePopup(Model.EBTRequestResponsePairExtensions.GetRequests(pairs), Model.EBTRequestResponsePairExtensions.GetResponses(pairs))
            ResponseMessagePopup.ShowPopup = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs from the confirm popup's PopupClosed callback and reads the EBT responses that the
    ''' popup collected.
    ''' </summary>
    Private Sub OnVoidFI()
        If ShowEBTResponses(Of Model.EBTAdjustBenefitsRequest)(ConfirmVoidVM.EBTResponses) Then
            ' Voided (4) is one of the IDs that Initialize treats as not voidable, so the hidden
            ' Void button stays consistent with the new status.
            m_SelectedFoodInstrument.SetFICreationStatus(Model.FoodInstrumentCreationStatus.Voided)
            IsVoidFIVisible = False
            ' FIVoidDate and FIVoidReason query the void record on every get, so raising them
            ' makes the view reload those values from the data store.
            RaisePropertyChanged("FoodInstrumentStatus", "FIVoidDate", "FIVoidReason")
        Else
            ' Publishes a Nothing payload, unlike OnCancel, which sends VoidFIParentVM.
            EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless PaidDate, PresentmentAmount and VendorID are all set.
    ''' </summary>
    Private Sub onCheckImageCommand(ByVal e As Object)
        If m_SelectedFoodInstrument.PaidDate IsNot Nothing AndAlso m_SelectedFoodInstrument.PresentmentAmount IsNot Nothing AndAlso m_SelectedFoodInstrument.VendorID IsNot Nothing Then

            PreviewHelper.LinkToCheck(m_SelectedFoodInstrument)
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' True only for status IDs 6, 7 and 8. The setter ignores its value and only raises a
    ''' notification, which makes bound views read the getter again.
    ''' </summary>
    Public Property IsLinktoCheckImageEnabled As Boolean
        Get
            If m_SelectedFoodInstrument IsNot Nothing Then

                If m_SelectedFoodInstrument.ctFICreationStatusID = 6 Or m_SelectedFoodInstrument.ctFICreationStatusID = 8 Or m_SelectedFoodInstrument.ctFICreationStatusID = 7 Then


                    Return True
                End If
                Return False
            Else
                Return False
            End If
        End Get
        Set(value As Boolean)
            MyBase.RaisePropertyChanged("IsLinktoCheckImageEnabled")
        End Set
    End Property
    Public Property shouldNavigateBack As Boolean
        Get
            Return m_shouldNavigateBack
        End Get
        Set(ByVal value As Boolean)
            m_shouldNavigateBack = value
        End Set
    End Property
    Public Property VoidFIParentVM As VoidFI
        Get
            Return m_VoidFIParentVM
        End Get
        Set(value As VoidFI)
            m_VoidFIParentVM = value
        End Set
    End Property

    Public Property CheckImagePopupVM As CheckImagePopupVM
        Get
            Return m_CheckImagePopupVM
        End Get
        Set(value As CheckImagePopupVM)
            m_CheckImagePopupVM = value
            RaisePropertyChanged("CheckImagePopupVM")
        End Set
    End Property

    Public Property SignedBy As String
        Get
            Return m_SignedBy
        End Get
        Set(value As String)
            m_SignedBy = value
            RaisePropertyChanged("SignedBy")
        End Set
    End Property

    Public Property SignatureImagePath() As System.Windows.Media.Imaging.BitmapImage
        Get
            Return m_SignatureImagePath
        End Get
        Set(value As System.Windows.Media.Imaging.BitmapImage)
            m_SignatureImagePath = value
            RaisePropertyChanged("SignatureImagePath")
        End Set
    End Property

    Public ReadOnly Property IsPaidDateVisible As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property PaidDate As System.Nullable(Of Date)
        Get
            Return m_SelectedFoodInstrument.PaidDate
        End Get
    End Property

    ''' <summary>
    ''' Returns the family's WIC ID string, not the numeric FamilyID. The first non-empty lookup
    ''' result is cached; with no family it returns Nothing.
    ''' </summary>
    Public ReadOnly Property FamilyID As String
        Get
            If m_FamilyWicId IsNot Nothing AndAlso m_FamilyWicId.Length > 0 Then
                Return m_FamilyWicId
            End If
            If (m_SelectedFoodInstrument.FamilyID IsNot Nothing) Then
                m_FamilyWicId = Model.Family.GetWicID(m_SelectedFoodInstrument.FamilyID.Value)
                Return m_FamilyWicId
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Cached the same way as FamilyID, but returns an empty string when the instrument has no
    ''' family.
    ''' </summary>
    Public ReadOnly Property PGName As String
        Get
            If m_ParentGuardianName IsNot Nothing AndAlso m_ParentGuardianName.Length > 0 Then
                Return m_ParentGuardianName
            End If
            If (m_SelectedFoodInstrument.FamilyID IsNot Nothing) Then

                m_ParentGuardianName = Model.Family.GetParentGuardian1FullName(m_SelectedFoodInstrument.FamilyID.Value)
                Return m_ParentGuardianName
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Public Property FIRejected As Boolean
        Get
            Return m_FIRejected
        End Get
        Set(ByVal value As Boolean)
            m_FIRejected = value
            RaisePropertyChanged(NameOf(FIRejected))
        End Set
    End Property
    Public Property IsVoidFIVisible() As Boolean
        Get
            Return m_IsVoidFIVisible
        End Get
        Set(value As Boolean)
            m_IsVoidFIVisible = value
            RaisePropertyChanged("IsVoidFIVisible")
        End Set
    End Property
    ''' <summary>
    ''' Created on first get. Items added later rely on the collection's own change events, because
    ''' only replacing the whole collection raises the property notification.
    ''' </summary>
    Public Property TransactionHistory() As ObjectModel.ObservableCollection(Of TransactionHistoryVM)
        Get
            If m_TransactionHistory Is Nothing Then
                m_TransactionHistory = New ObjectModel.ObservableCollection(Of TransactionHistoryVM)
            End If
            Return m_TransactionHistory
        End Get
        Set(value As ObjectModel.ObservableCollection(Of TransactionHistoryVM))
            m_TransactionHistory = value
            RaisePropertyChanged(NameOf(TransactionHistory))
        End Set
    End Property
    Public ReadOnly Property ForcePayments() As ObjectModel.ObservableCollection(Of ForcePaymentVM)
        Get
            If m_ForcePayments Is Nothing Then
                m_ForcePayments = New ObjectModel.ObservableCollection(Of ForcePaymentVM)
            End If
            Return m_ForcePayments
        End Get
    End Property
    ''' <summary>
    ''' The setter raises no change notification, so a bound view sees a new value only when it
    ''' reads the property again.
    ''' </summary>
    Public Property IsTrasactionHistoryVisible() As Boolean
        Get
            Return m_IsTrasactionHistoryVisible
        End Get
        Set(value As Boolean)
            m_IsTrasactionHistoryVisible = value
        End Set
    End Property
    Public Property IsForcePaymentVisible() As Boolean
        Get
            Return m_IsForcePaymentVisible
        End Get
        Set(value As Boolean)
            m_IsForcePaymentVisible = value
            RaisePropertyChanged("IsForcePaymentVisible")
        End Set
    End Property
    Public Property IsFIDetailsAvailable() As Boolean
        Get
            Return m_IsFIDetailsAvailable
        End Get
        Set(value As Boolean)
            m_IsFIDetailsAvailable = value
            RaisePropertyChanged("IsFIDetailsAvailable")
        End Set
    End Property
    Public Property ButtonVisibility() As Boolean
        Get
            Return m_ButtonVisibility
        End Get
        Set(value As Boolean)
            m_ButtonVisibility = value
            RaisePropertyChanged("ButtonVisibility")
        End Set
    End Property
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property IsPopupResultValid() As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property
    ''' <summary>
    ''' The setter raises no notification; Initialize changes the contents in place instead of
    ''' replacing the collection.
    ''' </summary>
    Public Property FoodIntrumentDetail() As ObjectModel.ObservableCollection(Of FoodInstrumentDetailVM)
        Get
            Return m_ObservableFoodInstrumentDetail
        End Get
        Set(value As ObjectModel.ObservableCollection(Of FoodInstrumentDetailVM))
            m_ObservableFoodInstrumentDetail = value
        End Set
    End Property
    Public Property ConfirmVoidVM() As ConfirmVoidFI
        Get
            Return m_ConfirmVoidFIVM
        End Get
        Set(value As ConfirmVoidFI)
            m_ConfirmVoidFIVM = value
            RaisePropertyChanged("ConfirmVoidVM")
        End Set
    End Property
    ''' <summary>
    ''' Built from a Decimal, so it always has a value.
    ''' </summary>
    Public ReadOnly Property FISerialNumber() As Decimal?
        Get
            Return New Nullable(Of Decimal)(m_SelectedFoodInstrument.SerialNumber)
        End Get
    End Property
    Public ReadOnly Property FIType() As Integer?
        Get
            Return m_SelectedFoodInstrument.FoodInstrumentTypeID
        End Get
    End Property
    ''' <summary>
    ''' Returns "No" when ManualTemplateID is Nothing or 0 and "Yes" for any other ID, such as 12.
    ''' The empty result applies only to a Nothing instrument, which Initialize replaces.
    ''' </summary>
    Public ReadOnly Property ManualFI() As String
        Get
            If m_SelectedFoodInstrument Is Nothing Then
                Return ""
            End If
            If m_SelectedFoodInstrument.ManualTemplateID Is Nothing OrElse m_SelectedFoodInstrument.ManualTemplateID = 0 Then
                Return "No"
            Else
                Return "Yes"
            End If
        End Get
    End Property
    ''' <summary>
    ''' The time of day is dropped, so the view shows only the calendar day.
    ''' </summary>
    Public ReadOnly Property FIFirstDateToSpend() As System.Nullable(Of Date)
        Get
            If m_SelectedFoodInstrument.FirstUseDate Is Nothing Then
                Return Nothing
            Else
                Return m_SelectedFoodInstrument.FirstUseDate.Value.Date
            End If
        End Get
    End Property
    Public ReadOnly Property FILastDateToSpend() As System.Nullable(Of Date)
        Get
            If m_SelectedFoodInstrument.LastUseDate Is Nothing Then
                Return Nothing
            Else
                Return m_SelectedFoodInstrument.LastUseDate.Value.Date
            End If
        End Get
    End Property
    ''' <summary>
    ''' Formats as currency in the current culture; a missing amount stays Nothing instead of
    ''' showing as zero.
    ''' </summary>
    Public ReadOnly Property FIPaidAmount() As String
        Get
            Return If(m_SelectedFoodInstrument.PaidAmount Is Nothing, Nothing, String.Format("{0:C}", m_SelectedFoodInstrument.PaidAmount))
        End Get
    End Property
    Public ReadOnly Property FIPresentmentAmount() As String
        Get
            Return If(m_SelectedFoodInstrument.PresentmentAmount Is Nothing, Nothing, String.Format("{0:C}", m_SelectedFoodInstrument.PresentmentAmount))
        End Get
    End Property
    Public ReadOnly Property ObligationAmount() As Decimal?
        Get
            Return m_SelectedFoodInstrument.ObligationAmount
        End Get
    End Property
    Public ReadOnly Property ClinicID() As Integer?
        Get
            Return m_SelectedFoodInstrument.ClinicID
        End Get
    End Property
    ''' <summary>
    ''' Looks up the clinic on every get; the result is not cached.
    ''' </summary>
    Public ReadOnly Property ClinicName As String
        Get
            Return If(m_SelectedFoodInstrument.ClinicID.HasValue, Model.Clinic.GetClinic(m_SelectedFoodInstrument.ClinicID.Value).DisplayName, Nothing)
        End Get
    End Property
    Public ReadOnly Property LocalAgencyID As Integer?
        Get
            If m_SelectedFoodInstrument.ClinicID IsNot Nothing Then
                ' Reads the agency through the instrument's Clinic navigation property, but only
                ' when ClinicID is set.
                Return m_SelectedFoodInstrument.Clinic.LocalAgencyID
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Queries again on every get. When ClinicID is Nothing or the agency is not found, it returns
    ''' whatever name an earlier get stored, which starts out as Nothing.
    ''' </summary>
    Public ReadOnly Property LocalAgencyName As String
        Get
            If m_SelectedFoodInstrument.ClinicID IsNot Nothing Then
                Dim la As Model.LocalAgency =
                    Model.LocalAgency.GetLocalAgency(m_SelectedFoodInstrument.Clinic.LocalAgencyID)

                If la IsNot Nothing Then
                    _localAgencyName = la.DisplayName
                End If
            End If

            Return _localAgencyName
        End Get
    End Property
    Private _fiRejectedReason As String = Nothing
    ''' <summary>
    ''' Calls VoidedFI twice, which means two data queries per get; it returns an empty string when
    ''' no void record exists.
    ''' </summary>
    Public ReadOnly Property FIVoidReason As String
        Get
            If VoidedFI IsNot Nothing Then
                Return VoidedFI.FIVoidReason.Name
            Else
                Return String.Empty
            End If
        End Get

    End Property

    ''' <summary>
    ''' Queries the rejection record on every get and matches its reason ID against the configured
    ''' reason list. With no rejection it returns the previously cached name, which starts out as
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property FIRejectedReason As String
        Get
            Dim rejectedFI As Model.FoodInstrumentRejection = Model.FoodInstrumentRejection.GetFoodInstrumentRejectionByFoodInstrumentID(m_SelectedFoodInstrument.ID)
            If rejectedFI IsNot Nothing Then
                _fiRejectedReason = (From _rejreason In Model.Configuration.Current.FIRejectedReasons Where _rejreason.ID = rejectedFI.lkFIRejectedReasonID).FirstOrDefault().Name
            End If
            Return _fiRejectedReason
        End Get
    End Property

    Public ReadOnly Property RejectionOverrideVisible As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Not cached, so each use by FIVoidDate and FIVoidReason runs a fresh query.
    ''' </summary>
    Public ReadOnly Property VoidedFI As Model.FoodInstrumentVoid
        Get
            Dim voidRecord = Model.FoodIssuance.GetFoodInstrumentVoid(m_SelectedFoodInstrument.ID)
            If voidRecord IsNot Nothing Then
                Return voidRecord
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property FIVoidDate As Date?
        Get
            Return If(VoidedFI Is Nothing, Nothing, New Date?(VoidedFI.VoidDate))
        End Get
    End Property

    ''' <summary>
    ''' Reads the status name again on each get, which lets OnVoidFI's notification show the Voided
    ''' status after SetFICreationStatus.
    ''' </summary>
    Public ReadOnly Property FoodInstrumentStatus As String
        Get
            If m_SelectedFoodInstrument.FICreationStatus Is Nothing Then
                Return ""
            Else
                Return m_SelectedFoodInstrument.FICreationStatus.Name
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns an empty string when there is no vendor, while VendorName returns Nothing in the
    ''' same case.
    ''' </summary>
    Public ReadOnly Property VendorWICID() As String
        Get
            Return If(m_Vendor Is Nothing, String.Empty, m_Vendor.WicId)
        End Get
    End Property
    Public ReadOnly Property VendorName() As String
        Get
            Return If(m_Vendor Is Nothing, Nothing, m_Vendor.Name)
        End Get
    End Property
    ''' <summary>
    ''' The instrument's own peer group comes first; otherwise the vendor's current assignment is
    ''' used. Each get queries again and refreshes m_pg. When neither source exists, it returns
    ''' whatever m_PeerGroupID already held, such as a value from the setter.
    ''' </summary>
    Public Property PeerGroupID() As Integer?
        Get
            If m_SelectedFoodInstrument.PeerGroupID IsNot Nothing Then
                m_PeerGroupID = m_SelectedFoodInstrument.PeerGroupID.Value
                m_pg = Model.PeerGroup.GetPeerGroup(m_PeerGroupID.Value)
            ElseIf m_Vendor IsNot Nothing Then
                Dim CurrentPeerGroupAssignment As Model.PeerGroupAssignment = Model.Vendor.GetCurrentPeerGroupAssignment(m_Vendor.ID)
                If CurrentPeerGroupAssignment IsNot Nothing Then
                    m_PeerGroupID = CurrentPeerGroupAssignment.PeerGroupID
                    m_pg = Model.PeerGroup.GetPeerGroup(m_PeerGroupID.Value)
                End If
            End If
            Return m_PeerGroupID
        End Get
        Set(value As Integer?)
            m_PeerGroupID = value
        End Set
    End Property
    ''' <summary>
    ''' Calls the PeerGroupID getter first so that m_pg matches the ID before its Name is read.
    ''' </summary>
    Public ReadOnly Property PeerGroupName As String
        Get
            If PeerGroupID IsNot Nothing Then
                Return m_pg.Name
            Else
                Return String.Empty
            End If
        End Get
    End Property
    Private ReadOnly Property PresentedAmount() As Decimal?
        Get
            Return m_SelectedFoodInstrument.PresentmentAmount
        End Get
    End Property
    ''' <summary>
    ''' Finds the participation month that contains LastUseDate and returns its description; it
    ''' returns an empty string when either the date or the month is missing.
    ''' </summary>
    Public ReadOnly Property ParticipationMonth() As String
        Get
            If m_SelectedFoodInstrument.LastUseDate IsNot Nothing Then
                Dim month As Model.ParticipationMonth = Model.ParticipationMonth.GetParticipationMonth(m_SelectedFoodInstrument.LastUseDate.Value)
                Return If(month Is Nothing, "", month.Description)
            Else
                Return String.Empty
            End If
        End Get
    End Property
    ''' <summary>
    ''' Each command property builds a new RelayCommand whose CanExecute reads PageIsReadOnly.
    ''' Raising their names makes the view fetch fresh commands that reflect the new read-only
    ''' state.
    ''' </summary>
    Public Overrides Property PageIsReadOnly As Boolean
        Get
            Return MyBase.PageIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsReadOnly = value
            RaisePropertyChanged("SaveCommand")
            RaisePropertyChanged("OverrideCommand")
            RaisePropertyChanged("CheckImageCommand")
        End Set
    End Property
    Public ReadOnly Property CheckImageVisible() As Boolean
        Get
            ' The check image is shown only when the configured banking provider is
            ' Tormevo.
            Return (Model.SystemConfiguration.Current.BankingProvider = Model.BankingProvider.Tormevo)
        End Get
    End Property
    ''' <summary>
    ''' Cache for FIRejections. It stays Nothing when there are no rejections, so such instruments
    ''' are queried again on every get.
    ''' </summary>
    Private m_FIRejections As List(Of FoodInstrumentRejectionHelper)
    Public ReadOnly Property FIRejections() As List(Of FoodInstrumentRejectionHelper)
        Get
            If m_FIRejections Is Nothing Then
                Dim rejections = Model.FoodInstrumentRejection.GetFoodInstrumentRejectionsByFoodInstrumentID(m_SelectedFoodInstrument.ID)
                If rejections Is Nothing OrElse rejections.Count = 0 Then
                    Return m_FIRejections
                End If
                m_FIRejections = (From _Item In rejections Select New FoodInstrumentRejectionHelper(_Item)).ToList()
            End If
            Return m_FIRejections
        End Get
    End Property
    ''' <summary>
    ''' This farmers-market flag, and the ones that follow, are fixed: they always return False or
    ''' an empty string.
    ''' </summary>
    Public ReadOnly Property IsFarmersMarket As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsWicChecks As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsFMBooklets As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property IsFMChecks As Boolean
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property FarmersMarketID As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property FarmersMarketName As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property FarmerID As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property FarmerName As String
        Get
            Return ""
        End Get
    End Property
    Public ReadOnly Property SerialNumberLabel As String
        Get
            Return "Serial #"
        End Get
    End Property
    Private m_ResponseMessagePopup As EBTResponseMessagePopup
    ''' <summary>
    ''' Raises a notification only when a different popup instance is assigned.
    ''' </summary>
    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set(ByVal value As EBTResponseMessagePopup)
            If Not m_ResponseMessagePopup Is value Then
                m_ResponseMessagePopup = value
                RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification.
    ''' </summary>
    Public Property AllowVoid As Boolean
        Get
            Return m_AllowVoid
        End Get
        Set(value As Boolean)
            m_AllowVoid = value
        End Set
    End Property
#End Region

#Region "Commands"
    ''' <summary>
    ''' Each get builds a new command. It can run only when the page is editable and the Void button
    ''' is visible, so once OnVoidFI hides the button, saving is disabled the next time CanExecute
    ''' is checked.
    ''' </summary>
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New Tormevo.Clinic.ViewModel.RelayCommand((AddressOf onSave), Function() Not PageIsReadOnly AndAlso IsVoidFIVisible)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            ' No CanExecute predicate is passed, so PageIsReadOnly does not gate cancel.
            Return New Tormevo.Clinic.ViewModel.RelayCommand((AddressOf Me.OnCancel))
        End Get
    End Property
    Public ReadOnly Property CheckImageCommand As System.Windows.Input.ICommand
        Get
            ' Gated only on read-only state; onCheckImageCommand itself checks that the paid date,
            ' amount and vendor are present.
            Return New Tormevo.Clinic.ViewModel.RelayCommand((AddressOf onCheckImageCommand), Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property ShowRedemptionTransactions As Boolean
        Get
            ' Always False, because IsFMEBT always returns False.
            Return IsFMEBT AndAlso ShowPopup
        End Get
    End Property
    Public ReadOnly Property IsFMEBT As Boolean
        Get
            Return False
        End Get
    End Property


#End Region
End Class
