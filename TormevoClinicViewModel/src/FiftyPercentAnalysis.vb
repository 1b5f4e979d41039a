' Backs the screen where a clinic user records whether a vendor is a fifty-percent vendor, as one
' step of vendor authorization. The constructors pick the authorization record, and the one taking
' a record also loads the stored answer from the current vendor operation. UpdateAnalysis then
' copies the comment and completion state from AuthorizationStep, so that property must be set
' first. OK validates, writes the answer onto the vendor operation and saves it, updates the
' authorization step with the comment, then publishes status and navigation events; Cancel only
' navigates back.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events

Public Class FiftyPercentAnalysis
    Inherits ViewModelBase
    Public Event OKButtonPressed()
    ''' <summary>
    ''' Authorization whose fifty-percent step OnOK updates and from which InitializeAuditDetails
    ''' copies audit data; the parameterless constructor leaves it Nothing when the vendor has
    ''' neither a current nor a reauthorization record.
    ''' </summary>
    Private m_VendorAuthorization As Model.VendorAuthorization
    Private m_Comment As String
    Private m_IsAnalysisDone As Boolean?
    Private m_Is50PercentVendor As Boolean?
    ''' <summary>
    ''' Set only by UpdateAnalysis, where it is True only while the step has no completion time.
    ''' </summary>
    Private m_IsAnalysisDoneEnabled As Boolean
    Public Property Comment As String
        Get
            Return m_Comment
        End Get
        Set(value As String)
            m_Comment = value
            PageIsDirty = True
            RaisePropertyChanged("Comment")
        End Set
    End Property
    Public Property IsAnalysisDone As Boolean?
        Get
            Return m_IsAnalysisDone
        End Get
        Set(value As Boolean?)
            m_IsAnalysisDone = value
            PageIsDirty = True

            ' With nullable logic only an explicit False passes this test, because Not Nothing is
            ' Nothing, which If treats as False. Unticking the done flag therefore drops any
            ' answer, while True or Nothing keeps it.
            If Not m_IsAnalysisDone AndAlso Is50PercentVendor IsNot Nothing Then
                Is50PercentVendor = Nothing
            End If

            RaisePropertyChanged("IsAnalysisDone")
        End Set
    End Property
    Public Property Is50PercentVendor As Boolean?
        Get
            Return m_Is50PercentVendor
        End Get
        Set(value As Boolean?)
            m_Is50PercentVendor = value
            PageIsDirty = True
            RaisePropertyChanged("Is50PercentVendor")
        End Set
    End Property
    Public Property IsAnalysisDoneEnabled As Boolean
        Get
            Return m_IsAnalysisDoneEnabled
        End Get
        Set(value As Boolean)
            m_IsAnalysisDoneEnabled = value
        End Set
    End Property
    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public Property AuthorizationStep As VendorAuthorizationStep
    Public Property AuditDetailsVM As AuditDetails
    Public Sub UpdateAnalysis()
        ' Because these go through the setters, loading marks PageIsDirty True. For example, a
        ' step with no completion time gives IsAnalysisDone False, which clears any answer the
        ' constructor loaded, and leaves IsAnalysisDoneEnabled True.
        Comment = AuthorizationStep.Comment
        IsAnalysisDone = AuthorizationStep.CompletedDateTime IsNot Nothing
        IsAnalysisDoneEnabled = AuthorizationStep.CompletedDateTime Is Nothing
    End Sub

    ''' <summary>
    ''' A new command is built on each read, and it can run only when the user has update access for
    ''' ClinicUserUpdatePrices.
    ''' </summary>
    Public ReadOnly Property FiftyPercent_OkCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOK,
                                    Function() SecurityManager.HasUpdateAccess(SecurityOperation.ClinicUserUpdatePrices))
        End Get
    End Property

    Public ReadOnly Property FiftyPercent_CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Needs m_VendorAuthorization to be assigned already; it copies the created and last-modified
    ''' user and date into the audit panel model.
    ''' </summary>
    Private Sub InitializeAuditDetails()
        AuditDetailsVM = New AuditDetails()
        AuditDetailsVM.CreatedDate = m_VendorAuthorization.CreatedDate
        AuditDetailsVM.CreatedByUser = m_VendorAuthorization.CreatedBy
        AuditDetailsVM.LastModifiedDate = m_VendorAuthorization.LastModifiedDate
        AuditDetailsVM.LastModifiedByUser = m_VendorAuthorization.LastModifiedBy
    End Sub
    ''' <summary>
    ''' Publishes a back-navigation request with no payload; nothing is saved and PageIsDirty is
    ''' left as it is.
    ''' </summary>
    Private Sub OnCancel(param As Object)
        EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.NavigationManagerNavigateBackEvent)().Publish(Nothing)
    End Sub
    Private Function Validate() As Boolean
        ' Errors from an earlier attempt are cleared first, so only the current state is reported.
        ClearAllValidationErrors()
        ' Fails only when the analysis is marked done (True) but no answer is chosen; done False
        ' or Nothing passes, as does any chosen answer. Raising the change notice lets the bound
        ' field show the new error.
        If IsAnalysisDone AndAlso Is50PercentVendor Is Nothing Then
            AddValidationError("Is50PercentVendor", "Please determine if vendor is 50% vendor or not.", MessageType.Erratum)
            RaisePropertyChanged("Is50PercentVendor")
            Return False
        End If
        Return True
    End Function
    Private Sub OnOK(param As Object)
        ' The summary is hidden before validating and shown again only if validation fails.
        IsValidationErrorSummaryVisible = False
        If Validate() Then
            ' The answer is written to the vendor operation first; it may be Nothing when the
            ' analysis isn't done.
            VendorShell.CurrentVendor.CurrentVendorOperation.Percent50VendorAnalysis = Is50PercentVendor
            VendorShell.CurrentVendor.CurrentVendorOperation.Save()
            ' Item1 of the step update's result decides whether the navigation panel reloads.
            VendorNavigationManager.Current.ReloadNavPanel = Model.VendorAuthorization.UpdateVendorAuthorizationStep(m_VendorAuthorization, Model.VendorAuthorization.SystemVendorAuthorizationSteps.fiftypercentanalysis, Comment).Item1

            Dim eventArgs As New Clinic.ViewModel.Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.FiftyPercentAnalysisSuccess,
                                                                                     Clinic.ViewModel.Events.StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.ShowStatusMessageBoxEvent)().Publish(eventArgs)
            ' Cleared after all saves and before navigating away, so the page no longer counts as
            ' holding unsaved changes.
            PageIsDirty = False
            EventAggregatorservice.EventService.GetEvent(Of Clinic.ViewModel.Events.VendorServicesNavigateEvent)().Publish("VendorAuthorization")
        Else
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Used when no authorization is passed in: it takes the current authorization, or else the
    ''' reauthorization one. Unlike the other constructor, it loads neither the stored answer nor
    ''' the audit details.
    ''' </summary>
    Public Sub New()
        HelpLink = Help.FiftyPercent_Vendor_Analysis

        If VendorShell.CurrentVendor.CurrentVendorAuthorization IsNot Nothing Then
            m_VendorAuthorization = VendorShell.CurrentVendor.CurrentVendorAuthorization
        ElseIf VendorShell.CurrentVendor.ReauthorizationVendorAuthorization IsNot Nothing Then
            m_VendorAuthorization = VendorShell.CurrentVendor.ReauthorizationVendorAuthorization
        End If
    End Sub
    Public Sub New(VendorAuthorization As Model.VendorAuthorization)
        HelpLink = Help.FiftyPercent_Vendor_Analysis

        m_VendorAuthorization = VendorAuthorization
        ' The analysis counts as done when any answer, True or False, is stored. IsAnalysisDone
        ' is set while the answer is still Nothing, so a stored False leaves the answer False.
        ' Its setter clears the answer only when no answer is stored.
        IsAnalysisDone = CType(VendorShell.CurrentVendor.CurrentVendorOperation.Percent50VendorAnalysis, Boolean?) IsNot Nothing
        Is50PercentVendor = VendorShell.CurrentVendor.CurrentVendorOperation.Percent50VendorAnalysis
        InitializeAuditDetails()
    End Sub

End Class
