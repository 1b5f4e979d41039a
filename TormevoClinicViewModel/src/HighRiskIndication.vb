' Lets a user flag a vendor as high risk by moving reason lookups from a source list to a
' destination list and setting an expiration date and comments. The private constructor loads the
' configured reasons and a default expiration date. The public constructors then attach the
' vendor, load any current high-risk record and move its saved reasons to the destination, and
' finally call Initialize to clear the dirty flag. Saving validates, writes the high-risk record
' first to obtain its ID, writes one reason row per chosen reason under that ID, then resets the
' vendor shell and raises SaveButtonPressed. Cancel asks for confirmation only when there are
' unsaved edits.
Imports System.Collections.ObjectModel
Imports Tormevo.Model
Imports System.Windows
Imports System.Windows.Input
Imports System.Text
Imports Tormevo.Common.Logging
Imports Tormevo.Framework

Public Class HighRiskIndication
    Inherits ViewModelBase

#Region " Constructors "

    Private Sub New()

        Dim mStateHighRiskReasons As IList(Of Tormevo.Model.Lookup.VendorHighRiskReason) = Tormevo.Model.Configuration.Current.VendorHighRiskReasons
        ' Each configured reason is wrapped in a new Lookup.VendorHighRiskReason built from it.
        Me.m_StateHighRiskReasons = mStateHighRiskReasons.ConvertAll(Of Lookup.VendorHighRiskReason)(Function(Item As Tormevo.Model.Lookup.VendorHighRiskReason) New Lookup.VendorHighRiskReason(Item))

        Me.m_SourceHighRiskReason = New ObservableCollection(Of Object)
        ' The source list receives the configured objects themselves, not the wrapped ones.
        ' CheckForCurrentHighRiskStatus matches against these same objects and moves them.
        For Each reasons As Tormevo.Model.Lookup.VendorHighRiskReason In mStateHighRiskReasons
            SourceHighRiskReason.Add(reasons)
        Next reasons

        ' The destination list starts empty. It fills from the saved record or from the user's
        ' picks, and it is what gets validated and saved.
        Me.m_DestinationHighRiskReason = New ObservableCollection(Of Object)


        ' This is the default expiration. For example, a setting of 90 gives today plus 90 days,
        ' while zero or a negative value leaves no date. A loaded high-risk record overrides it
        ' later.
        If Model.SystemConfiguration.Current.HighRiskExpirationDays > 0 Then
            m_HighRiskExpirationDate = Model.TormevoDate.Today.AddDays(Model.SystemConfiguration.Current.HighRiskExpirationDays)
        Else
            m_HighRiskExpirationDate = Nothing
        End If

        ' This call runs again at the end of each public constructor. It is repeated because
        ' CheckForCurrentHighRiskStatus sets properties that mark the page dirty.
        Initialize()

    End Sub

    ''' <summary>
    ''' Vendor from the shell
    ''' </summary>
    Public Sub New(ByRef _Vendor As Model.Vendor)
        ' Must run first so the source and destination collections exist before
        ' CheckForCurrentHighRiskStatus moves items between them.
        Me.New()

        Me.m_Vendor = _Vendor

        ' Check for existing high risk record and expiration date
        CheckForCurrentHighRiskStatus(Me.m_Vendor.ID)

        ' Clears the dirty flag that was set by loading the existing expiration date and comments.
        Initialize()

    End Sub

    ''' <summary>
    ''' Vendor from the shell
    '''   and
    ''' High Risk Factors from vendor behaviors to be string-ized
    ''' </summary>
    Public Sub New(ByRef _Vendor As Model.Vendor, _HighRiskFactors As List(Of String))
        Me.New()

        Me.m_Vendor = _Vendor

        ' Check for existing high risk record and expiration date
        CheckForCurrentHighRiskStatus(Me.m_Vendor.ID)

        ' The factor line is shown only when factors were passed. For example, {"A","B"} displays
        ' as "A, B".
        If _HighRiskFactors.Count > 0 Then
            Me.m_IsHighRiskListVisible = True
            Me.m_HighRiskList = FormatHighRiskList(_HighRiskFactors)
        End If

        ' Runs last so the loaded record and factor list do not leave the page marked dirty.
        Initialize()

    End Sub

#End Region

#Region " Base Overrides "

    Public Sub Initialize()

        Me.HelpLink = Help.Manage_High_Risk

        PageIsDirty = False
    End Sub
#End Region

#Region " Public Events "
    Public Event PopupClosed()
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()
    Public Event CommunicateVendorButtonPressed()
#End Region

#Region " Public Properties "

    Private m_NotifyVendor As Boolean = False
    Public Property NotifyVendor() As Boolean
        Get
            Return m_NotifyVendor
        End Get
        Set(ByVal value As Boolean)
            m_NotifyVendor = value
            RaisePropertyChanged("NotifyVendor")
        End Set
    End Property
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            ' Setting False raises PopupClosed every time, even when the popup was already closed.
            m_ShowPopup = value
            ' close the popup from the case closure shell popup
            If Not value Then
                RaiseEvent PopupClosed()
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_SourceHighRiskReason As ObservableCollection(Of Object)
    Public Property SourceHighRiskReason() As ObservableCollection(Of Object)
        Get
            Return m_SourceHighRiskReason
        End Get
        Set(value As ObservableCollection(Of Object))
            m_SourceHighRiskReason = value
            RaisePropertyChanged("SourceHighRiskReason")
        End Set
    End Property

    Private m_DestinationHighRiskReason As ObservableCollection(Of Object)
    Public Property DestinationHighRiskReason() As ObservableCollection(Of Object)
        Get
            Return m_DestinationHighRiskReason
        End Get
        Set(value As ObservableCollection(Of Object))
            m_DestinationHighRiskReason = value
            RaisePropertyChanged("DestinationHighRiskReason")
        End Set
    End Property

    Private m_HighRiskExpirationDate As Date?
    Public Property HighRiskExpirationDate() As Date?
        Get
            Return m_HighRiskExpirationDate
        End Get
        Set(value As Date?)
            m_HighRiskExpirationDate = value
            ' Any assignment marks the page dirty, including the one made while loading an
            ' existing record.
            PageIsDirty = True
            RaisePropertyChanged("HighRiskExpirationDate")
        End Set
    End Property

    Private m_Comments As String
    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
            PageIsDirty = True
            RaisePropertyChanged("Comments")
        End Set
    End Property


    Private m_VendorHighRisk As Tormevo.Model.VendorHighRisk


    Private m_VendorToVendorRiskAnalysis As Tormevo.Model.VendorToVendorRiskAnalysis

    Private m_Vendor As Model.Vendor
    Private m_VendorRiskItem As VendorRiskAnalysisItem

    Private m_StateHighRiskReasons As IEnumerable(Of ViewModel.Lookup.VendorHighRiskReason)

    Public Property VendorHighRisk() As Model.VendorHighRisk
        Get
            Return m_VendorHighRisk
        End Get
        Set(value As Model.VendorHighRisk)
            m_VendorHighRisk = value
            RaisePropertyChanged("VendorHighRisk")
        End Set
    End Property

    Private m_IsHighRiskListVisible As Boolean = False
    Public Property IsHighRiskListVisible As Boolean
        Get
            Return m_IsHighRiskListVisible
        End Get
        Set(value As Boolean)
            m_IsHighRiskListVisible = value
            RaisePropertyChanged("IsHighRiskListVisible")
        End Set
    End Property

    Private m_HighRiskList As String
    Public Property HighRiskList As String
        Get
            Return m_HighRiskList
        End Get
        Set(value As String)
            m_HighRiskList = value
            RaisePropertyChanged("HighRiskList")
        End Set
    End Property


    Private m_CommunicationIndividualPopup As VendorCommunicationIndividualPopup
    Public Property CommunicationIndividualPopup() As VendorCommunicationIndividualPopup
        Get
            Return m_CommunicationIndividualPopup
        End Get
        Set(ByVal value As VendorCommunicationIndividualPopup)
            m_CommunicationIndividualPopup = value
            RaisePropertyChanged("CommunicationIndividualPopup")
        End Set
    End Property

#End Region

#Region " Commands "

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' A new command is built on each read. Saving requires update access, while
            ' ItemCommand below needs only read access.
            Return New RelayCommand(AddressOf OnSaveSettings, Function() SecurityManager.HasUpdateAccess(AccessControl.TormevoNode.High_Risk_Indication))
        End Get
    End Property

    Public ReadOnly Property ItemCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnItem, Function() Security.SecurityManager.HasAccess(AccessControl.TormevoNode.High_Risk_Indication))
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnItem(Obj As Object)
        ' Marks the page dirty when a list item is acted on, so Cancel will prompt before
        ' discarding.
        PageIsDirty = True
    End Sub

    Private Function CustomDictionary() As Dictionary(Of String, String)
        Dim mDic As Dictionary(Of String, String) = New Dictionary(Of String, String)
        mDic.Add("Key", "Value")
        Return mDic
    End Function

    Private Sub OnSaveSettings(NavigateTo As Object)
        ' Errors are cleared first because ValidateCheck passes only when the error count is zero.
        ' Stale errors would otherwise block every save.
        ClearAllValidationErrors()

        If ValidateCheck() Then
            Dim mNewVendorHighRiskID As Integer
            ' The high-risk record must be saved before its reasons, since each reason row needs
            ' the record ID returned here.
            mNewVendorHighRiskID = SaveHighRisk(Me.m_VendorHighRisk)
            SaveHighRiskReasons(Me.m_DestinationHighRiskReason, mNewVendorHighRiskID)

            PostStatusMessage(String.Format(StringTable.Vendor.InformationalMessages.SaveSuccess, "High risk reason "))
            PageIsDirty = False
        Else
            IsValidationErrorSummaryVisible = True
            Exit Sub
        End If

        ' The shell is reset only when a vendor is open in it. NotifyVendor is passed on before
        ' the reset.
        If VendorShell.CurrentVendor Is Nothing Then
            ' No need to reset the high risk indication from the vendor module
        Else
            If Me.NotifyVendor Then
                VendorShell.NotifyVendor = True
            End If
            ' Does a reset because the Vendor has been flagged as high risk or not
            VendorShell.ResetHighRisk()
        End If

        ' In popup mode, closing raises PopupClosed and then SaveButtonPressed. Otherwise
        ' SaveButtonPressed is raised and the shell redirects to the folder.
        If Me.ShowPopup Then
            Me.ShowPopup = False
            ' sends cancel back to the closure shell
            RaiseEvent SaveButtonPressed()
        Else
            RaiseEvent SaveButtonPressed()
            VendorShell.RedirectToFolder()
        End If

    End Sub


    Private Sub OnPrintVerificationClosed()

        ' Performs the same close-and-notify steps as the popup branch of a save, without saving
        ' anything.
        Me.ShowPopup = False
        ' sends cancel back to the closure shell
        RaiseEvent SaveButtonPressed()
    End Sub


    Private Sub OnCancel(NavigateTo As Object)
        ' The prompt appears only for an editable page with unsaved edits. In every other case
        ' cancel acts as if No were chosen.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            OnCancelConfirmation(New ViewModel.MessageBoxButtonPressedEventArgs(MessageBoxResult.No))
        End If
    End Sub
    Private Sub OnCancelConfirmation(Param As ViewModel.MessageBoxButtonPressedEventArgs)
        ' Yes runs a full save, and a failed validation keeps the page open. No discards edits and
        ' closes the popup. Cancel leaves everything as it is.
        If Param.Result = MessageBoxResult.Yes Then
            OnSaveSettings(Nothing)
        ElseIf Param.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            Me.PageIsDirty = False
            Me.ShowPopup = False
        End If
    End Sub
#End Region

#Region " Private Methods "
    Private Function SaveHighRisk(HighRisk As VendorHighRisk) As Integer
        ' With no current record a new one is created. A record loaded at construction is reused,
        ' so the same object goes to InsertOrUpdateHighRisk.
        If IsNothing(HighRisk) Then
            HighRisk = New Model.VendorHighRisk
        End If
        With HighRisk
            .VendorID = Me.m_Vendor.ID
            ' The effective and created dates and users are reset to now and to the current user
            ' on every save, even for an existing record.
            .EffectiveDate = TormevoDateTime.Now
            If Me.m_HighRiskExpirationDate.HasValue Then
                .ExpirationDate = Me.m_HighRiskExpirationDate.Value
            Else
                .ExpirationDate = Nothing
            End If
            .AssignmentComment = Me.m_Comments
            .CreatedDate = TormevoDateTime.Now
            .CreatedByAppUserID = AppUser.LoggedInUser.ID
            .LastModifiedDate = TormevoDateTime.Now
            .LastModifiedByAppUserID = AppUser.LoggedInUser.ID
        End With

        ' The ID comes from the record that the insert-or-update call returns, not from the object
        ' passed in.
        Return Model.VendorHighRisk.InsertOrUpdateHighRisk(HighRisk).ID
    End Function

    Private Sub SaveHighRiskReasons(HighRiskReasons As ObservableCollection(Of Object), HighRiskID As Integer)
        Dim mNewVendorHighRiskReasons As IList(Of Model.VendorHighRiskReason) = New List(Of Model.VendorHighRiskReason)

        ' The loop reads the field rather than the parameter. Every destination item must be a
        ' Lookup.VendorHighRiskReason, or the typed loop variable fails to convert.
        For Each Reason As Tormevo.Model.Lookup.VendorHighRiskReason In Me.m_DestinationHighRiskReason
            Dim mVendorReasonChange As New Model.VendorHighRiskReason()
            With mVendorReasonChange
                .VendorHighRiskID = HighRiskID
                ' Each row links the saved high-risk record to one lookup reason by its ID.
                .lkVendorHighRiskReasonID = Reason.ID
                .CreatedDate = TormevoDateTime.Now
                .CreatedByAppUserID = AppUser.LoggedInUser.ID
                .LastModifiedDate = TormevoDateTime.Now
                .LastModifiedByAppUserID = .CreatedByAppUserID
            End With
            mNewVendorHighRiskReasons.Add(mVendorReasonChange)
        Next Reason

        Dim mReply As ICollection(Of Model.VendorHighRiskReason) = Model.VendorHighRiskReason.InsertOrUpdateHighRiskReasons(mNewVendorHighRiskReasons)

    End Sub

    Private Sub CheckForCurrentHighRiskStatus(VendorID As Integer)
        Dim mVendorHighRisks As List(Of VendorHighRisk)
        Dim mVendorHighRiskReasons As List(Of Model.VendorHighRiskReason)
        ' Only the first current record is used when several are returned.
        mVendorHighRisks = VendorHighRisk.GetCurrentHighRisksByVendor(VendorID)
        If Not IsNothing(mVendorHighRisks) AndAlso mVendorHighRisks.Count > 0 Then
            m_VendorHighRisk = mVendorHighRisks(0)
            ' Assigning through the properties raises change notifications but also marks the page
            ' dirty, which the constructor's final Initialize clears.
            HighRiskExpirationDate = m_VendorHighRisk.ExpirationDate
            Comments = m_VendorHighRisk.AssignmentComment

            mVendorHighRiskReasons = Model.VendorHighRiskReason.GetHighRiskReasonsByHighRiskID(m_VendorHighRisk.ID)

            For Each r As Model.VendorHighRiskReason In mVendorHighRiskReasons
                ' Finds the source item whose ID matches the saved reason and moves it to the
                ' destination. For example, with source [1,2,3] and saved [3], the source becomes
                ' [1,2] and the destination [3]. Saved IDs with no match are skipped.
                For n As Integer = 0 To m_SourceHighRiskReason.Count - 1
                    If CType(m_SourceHighRiskReason(n), Tormevo.Model.Lookup.VendorHighRiskReason).ID = r.lkVendorHighRiskReasonID Then
                        m_DestinationHighRiskReason.Add(m_SourceHighRiskReason(n))
                        m_SourceHighRiskReason.Remove(m_SourceHighRiskReason(n))
                        ' Leaves the inner loop right after the removal, since the source list has
                        ' shrunk and its indexes have shifted.
                        Exit For
                    End If
                Next n
            Next

        End If
    End Sub

    Public Function FormatHighRiskList(Indicators As List(Of String)) As String
        Dim sb As New StringBuilder
        ' An empty list gives an empty string, which also avoids a Substring with a negative
        ' length below.
        If Indicators.Count = 0 Then Return ""
        For Each indicator In Indicators
            sb.Append(indicator + ", ")
        Next
        ' Drops the trailing separator. For example, ["Late","Fraud"] builds "Late, Fraud, ",
        ' which becomes "Late, Fraud".
        Return sb.ToString.Substring(0, sb.Length - 2)
    End Function

    ''' <summary>
    ''' Validation rules for the pages on a fresh-load (nothing in the list of controls)
    ''' </summary>
    Private Function ValidateCheck() As Boolean

        ' At least one reason must be chosen.
        If m_DestinationHighRiskReason.Count = 0 Then
            AddValidationError("DestinationHighRiskReason", StringTable.Vendor.ValidationErrorMessages.HighRiskReasonRequired, MessageType.Erratum)
            RaisePropertyChanged("DestinationHighRiskReason")
        End If

        ' A missing date passes, and today's date is accepted. Only a date earlier than today is
        ' an error.
        If Not IsNothing(m_HighRiskExpirationDate) AndAlso Me.m_HighRiskExpirationDate < Model.TormevoDate.Today.Date Then
            AddValidationError("HighRiskExpirationDate", StringTable.Vendor.ValidationErrorMessages.InvalidExpirationDate, MessageType.Erratum)
            RaisePropertyChanged("HighRiskExpirationDate")
        End If

        ' Ensure the validations are still in a good state.
        ValidateCheck = Me.ValidationErrors.Count = 0

    End Function

#End Region

End Class
