' Completes one vendor authorization step from a popup. The constructor that takes a step fetches
' it by ID, and Initialize fills Title, Comment, FinishDate and HelpLink from it. The save command
' validates FinishDate; on success, step 15 also activates the parent authorization.
' UpdateVendorAuthorizationStep then writes the comment, date and current user and raises the
' shared AuthStepUpdated event. A success message chosen by step ID is published, and navigation
' goes to VendorSearch for step 15 or VendorAuthorization otherwise. The parameterless constructor
' does no setup and leaves m_VendorAuthorizationStep as Nothing.
Imports System.Windows.Input

Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Commands


''' <summary>
''' Represents a VM for controls on the vendor finish authorization step.
''' </summary>

Public Class VendorCheckItemFinishPopup
    Inherits ViewModelBase

#Region "Private Data"
    Private m_Comment As String
    Private m_Title As String
    Private m_FinishDate As Nullable(Of Date)

    Private m_ShowPopup As Boolean
    Private m_VendorAuthorizationStep As Model.VendorAuthorizationStep
#End Region

#Region "Constructors"
    Public Sub New()


    End Sub

    Public Sub New(VendorAuthorizationStep As VendorAuthorizationStep)
        ' Edits apply to the object returned by GetVendorAuthorizationStep for the argument's
        ' VendorAuthorizationStepModel.ID, not to the argument itself. Initialize must follow,
        ' because it reads that object.
        Me.m_VendorAuthorizationStep = Model.VendorAuthorization.GetVendorAuthorizationStep(VendorAuthorizationStep.VendorAuthorizationStepModel.ID)

        Initialize()
    End Sub
#End Region

#Region "Properties"
    Public Overridable Property Title() As String
        Get
            Return Me.m_Title
        End Get
        Set(ByVal value As String)
            Me.m_Title = value
            RaisePropertyChanged("Title")
        End Set
    End Property

    Public Overridable Property Comment() As String
        Get
            Return Me.m_Comment
        End Get
        Set(ByVal value As String)
            Me.m_Comment = value
            Me.PageIsDirty = True
            RaisePropertyChanged("Comment")
        End Set
    End Property

    Public Overridable Property FinishDate() As Nullable(Of Date)
        Get
            Return Me.m_FinishDate
        End Get
        Set(ByVal value As Nullable(Of Date))
            ' Errors on FinishDate are dropped as soon as any date is set, and OnFinishOk adds
            ' them again if the date still fails its checks. Setting Nothing keeps the existing
            ' errors.
            If value.HasValue = True Then
                ClearValidationErrors("FinishDate")
            End If
            Me.m_FinishDate = value
            Me.PageIsDirty = True
        End Set
    End Property
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value

            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

#End Region

#Region "Events"
    ''' <summary>
    ''' Event to tell the View that the OK button has been pressed
    ''' </summary>
    Public Event OKButtonPressed()

    ''' <summary>
    ''' Shared, so a listener subscribes once on the class and hears every instance's save. It is
    ''' raised after each call to UpdateVendorAuthorizationStep.
    ''' </summary>
    Public Shared Event AuthStepUpdated()
#End Region


#Region "Commands"

    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New DelegateCommand(Of Object)(AddressOf Me.OnFinishOk)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New DelegateCommand(Of Object)(AddressOf Me.OnFinishCancel)
        End Get
    End Property

#End Region
#Region "Private Methods"

    Private Sub Initialize()
        ' A user-defined step's name takes precedence; otherwise the system-defined step's name is
        ' used.
        If Not Me.m_VendorAuthorizationStep.UserDefinedVendorAuthorizationStep Is Nothing Then
            Me.Title = Me.m_VendorAuthorizationStep.UserDefinedVendorAuthorizationStep.Name
        Else
            Me.Title = Me.m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStep.Name
        End If

        ' These assignments go through the Comment and FinishDate setters, which set PageIsDirty
        ' to True, so the page counts as dirty before the user edits anything.
        Me.Comment = Me.m_VendorAuthorizationStep.Comment

        ''Default Finish Date to current date when adding an authorization step.
        If Not Me.m_VendorAuthorizationStep.CompletedDatetime.HasValue Then
            ' An uncompleted step defaults to the current date and time; a completed one shows its
            ' stored completion date.
            Me.FinishDate = TormevoDateTime.Now
        Else
            Me.FinishDate = Me.m_VendorAuthorizationStep.CompletedDatetime
        End If


        ' HelpLink is picked by substring match on the title in this order, so a title containing
        ' two phrases gets the first one's link. With no match or no title, HelpLink keeps its
        ' previous value.
        If Me.Title IsNot Nothing AndAlso Me.Title.Contains("Infant Formula Supplier Verified") Then
            HelpLink = Help.Infant_Formula_Supplier_Verified

        ElseIf Me.Title IsNot Nothing AndAlso Me.Title.Contains("Signed Agreement") Then
            HelpLink = Help.Signed_Agreement

        ElseIf Me.Title IsNot Nothing AndAlso Me.Title.Contains("Training Completed") Then
            HelpLink = Help.Training_Completed
        End If
    End Sub


    ''' <summary>
    ''' Update the vendor authorizastion step.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateVendorAuthorizationStep()

        ' The fields are copied only when IsValid is True, while the save and the event below run
        ' in both cases. OnFinishOk calls this only on its valid branch.
        If Me.IsValid = True Then
            Me.m_VendorAuthorizationStep.Comment = Comment
            Me.m_VendorAuthorizationStep.CompletedDatetime = Me.FinishDate
            Me.m_VendorAuthorizationStep.CompletedByAppUserID = AppUser.LoggedInUser.ID
        End If


        '!!!08022017: Force NavMgrData to be reloaded from the VendorService layer upon next navigation event.
        VendorNavigationManager.Current.ReloadNavPanel = True

        Model.VendorAuthorizationStep.UpdateVendorAuthorizationStep(Me.m_VendorAuthorizationStep)
        RaiseEvent AuthStepUpdated()
    End Sub

    Private Sub OnFinishOk(ByVal param As Object)

        ' Each check adds its own error. Nothing gives FinishDateInvalid. Otherwise, a date after
        ' today gives FinishDateInFuture, and year 1, the year of Date.MinValue, gives
        ' FinishDateInvalid. Only the date parts are compared, so any time later today still
        ' passes.
        If IsNothing(FinishDate) = True Then
            Me.AddValidationError("FinishDate", StringTable.VendorAuthorization.ValidationErrorMessages.FinishDateInvalid, MessageType.Erratum)
        Else
            If FinishDate.Value.Date > TormevoDate.Today.Date Then
                Me.AddValidationError("FinishDate", StringTable.VendorAuthorization.ValidationErrorMessages.FinishDateInFuture, MessageType.Erratum)
            End If

            If FinishDate.Value.Year = 1 Then
                Me.AddValidationError("FinishDate", StringTable.VendorAuthorization.ValidationErrorMessages.FinishDateInvalid, MessageType.Erratum)
            End If
        End If
        ' On failure the SaveFail message is published with the Informational type and the error
        ' summary is shown; nothing is saved.
        If Me.IsValid = False Then

            Dim statusMessageEventArgs As New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.SaveFail, Events.StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(statusMessageEventArgs)

            Me.IsValidationErrorSummaryVisible = True
        Else

            Me.PageIsDirty = False

            ' The parent authorization is loaded on every successful save but is changed and
            ' written back only for step 15.
            Dim VendorAuth As Model.VendorAuthorization = Model.VendorAuthorization.GetVendorAuthorization(m_VendorAuthorizationStep.VendorAuthorizationID)

            If m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 15 Then

                ' Single throws unless exactly one configured status has ID 1.
                Dim status As VendorAuthorizationStatus = Model.Configuration.Current.VendorAuthorizationStatuses.Where(Function(_Item As VendorAuthorizationStatus)
                                                                                                                            Return _Item.ID = 1
                                                                                                                        End Function).Single
                VendorAuth.VendorAuthorizationStatus = status
                VendorAuth.EffectiveDate = TormevoDate.Today

                ' Expiration is today plus the configured number of years, so an interval of 3
                ' gives a date three years after today's EffectiveDate.
                VendorAuth.ExpirationDate = DateAdd(DateInterval.Year, SystemConfiguration.Current.VendorExpirationYearInterval, TormevoDate.Today)
                Model.VendorAuthorization.UpdateVendorAuthorization(VendorAuth)
            End If

            ' The step is saved after the authorization update, so for step 15 the authorization
            ' is already written when AuthStepUpdated fires.
            Me.UpdateVendorAuthorizationStep()

            Dim statusMessageEventArgs As New Events.StatusMessageEventArgs
            ' Steps 2, 5, 6 and 9 get their own success text; every other ID, including 15, gets
            ' CustomStepSuccess.
            If m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 2 Then
                statusMessageEventArgs = New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.SignedAgreementSuccess, Events.StatusMessageTypeEnum.Informational)


            ElseIf m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 5 Then
                statusMessageEventArgs = New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.ScheduleTrainingSuccess, Events.StatusMessageTypeEnum.Informational)


            ElseIf m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 6 Then
                statusMessageEventArgs = New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.TrainingCompletedSuccess, Events.StatusMessageTypeEnum.Informational)


            ElseIf m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 9 Then
                statusMessageEventArgs = New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.InfantFormulaSupplierVerifiedSuccess, Events.StatusMessageTypeEnum.Informational)


            Else
                statusMessageEventArgs = New Events.StatusMessageEventArgs(StringTable.VendorAuthorization.InformationalMessages.CustomStepSuccess, Events.StatusMessageTypeEnum.Informational)
            End If
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(statusMessageEventArgs)

            Me.IsValidationErrorSummaryVisible = False

            ' Step 15 leaves the authorization flow for VendorSearch; all other steps return to
            ' VendorAuthorization.
            If m_VendorAuthorizationStep.SystemDefinedVendorAuthorizationStepID = 15 Then
                EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorSearch")
            Else
                EventAggregatorservice.EventService.GetEvent(Of Events.VendorServicesNavigateEvent).Publish("VendorAuthorization")
            End If

        End If
    End Sub

    ''' <summary>
    ''' Navigates back without saving, leaving PageIsDirty and the step untouched.
    ''' </summary>
    Private Sub OnFinishCancel(ByVal param As Object)

        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)

    End Sub

#End Region 'Methods

End Class
