''' <summary>
''' Screen of the current vendor's authorization checklist: the steps of its current (or, while it
''' is reauthorizing, its reauthorization) vendor authorization.
''' </summary>
Public Class VendorAuthorization
    Inherits ViewModelBase

    ''' <summary>Shows the checklist.</summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>Shows the checklist opened at the step of that caption ("Schedule Training", "Training Completed").</summary>
    Public Sub New(ByVal StepName As String)
        Me.StepName = StepName
        HelpLink = Help.Vendor_Authorization
        Vendor = VendorShell.CurrentVendor
        LoadChecklist()
        If StepName IsNot Nothing Then AuthorizationStep = Steps.FirstOrDefault(Function(_Step) _Step.CheckStepName = StepName)
    End Sub

    Public Property Vendor As Model.Vendor

    Private m_Authorization As Model.VendorAuthorization
    ''' <summary>The vendor's authorization whose checklist is shown: its reauthorization while it is reauthorizing, else its current one.</summary>
    Public Property Authorization As Model.VendorAuthorization
        Get
            Return m_Authorization
        End Get
        Set(value As Model.VendorAuthorization)
            m_Authorization = value
            RaisePropertyChanged("Authorization")
        End Set
    End Property

    Private m_Steps As List(Of VendorAuthorizationStep)
    ''' <summary>The steps of the checklist.</summary>
    Public Property Steps As List(Of VendorAuthorizationStep)
        Get
            Return m_Steps
        End Get
        Set(value As List(Of VendorAuthorizationStep))
            m_Steps = value
            RaisePropertyChanged("Steps")
        End Set
    End Property

    ''' <summary>Finishes the step the screen works on, with its comment.</summary>
    Public ReadOnly Property CompleteStepCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCompleteStep, Function() AuthorizationStep IsNot Nothing AndAlso Not AuthorizationStep.IsFinished AndAlso Authorization IsNot Nothing)
        End Get
    End Property

    Private Sub LoadChecklist()
        Dim current As Model.VendorAuthorization = Nothing
        If Vendor IsNot Nothing Then
            current = If(Vendor.IsReAuthorizing AndAlso Vendor.ReauthorizationVendorAuthorization IsNot Nothing, Vendor.ReauthorizationVendorAuthorization, Vendor.CurrentVendorAuthorization)
        End If
        Authorization = If(current Is Nothing OrElse current.ID = 0, current, Model.VendorAuthorization.GetVendorAuthorization(current.ID))
        Steps = ConvertModelStepsToVMSteps(Authorization?.VendorAuthorizationSteps)
    End Sub

    ''' <summary>
    ''' A system-defined step is finished as the system finishes it (VendorAuthorization.UpdateVendorAuthorizationStep),
    ''' a user-defined one is stored finished by the user; the checklist and its menu are then reloaded.
    ''' </summary>
    Private Sub OnCompleteStep(ByVal param As Object)
        Dim finishing = AuthorizationStep
        If finishing.IsSystemDefined Then
            Dim systemStepID = If(finishing.VendorAuthorizationStepModel.SystemDefinedVendorAuthorizationStepID, finishing.SystemDefinedVendorAuthorizationStep.ID)
            Model.VendorAuthorization.UpdateVendorAuthorizationStep(Authorization.ID, CType(systemStepID, Model.VendorAuthorization.SystemVendorAuthorizationSteps), finishing.Comment)
        Else
            finishing.IsFinished = True
            finishing.CompletedDatetime = Model.TormevoDateTime.Now
            finishing.CompletedByAppUserID = Model.AppUser.LoggedInUserID
            finishing.VendorAuthorizationID = Authorization.ID
            Model.VendorAuthorizationStep.UpdateVendorAuthorizationStep(finishing.VendorAuthorizationStepModel)
        End If
        PostStatusMessage(StringTable.VendorAuthorization.InformationalMessages.CustomStepSuccess)
        LoadChecklist()
        AuthorizationStep = Steps.FirstOrDefault(Function(_Step) _Step.VendorAuthorizationStepID = finishing.VendorAuthorizationStepID)
        VendorNavigationManager.Current.ReloadNavPanel = True
        VendorShell.RefreshVendor()
    End Sub

    ''' <summary>Caption of the step the checklist was opened at; Nothing when opened at none.</summary>
    Public Property StepName As String

    Private m_AuthorizationStep As VendorAuthorizationStep
    ''' <summary>The step the screen works on.</summary>
    Public Property AuthorizationStep As VendorAuthorizationStep
        Get
            Return m_AuthorizationStep
        End Get
        Set(ByVal value As VendorAuthorizationStep)
            m_AuthorizationStep = value
            RaisePropertyChanged("AuthorizationStep")
        End Set
    End Property

    ''' <summary>The model's authorization steps as the vendor screens show them, in the same order.</summary>
    Public Shared Function ConvertModelStepsToVMSteps(ByVal ModelSteps As List(Of Model.VendorAuthorizationStep)) As List(Of VendorAuthorizationStep)
        Return If(ModelSteps, New List(Of Model.VendorAuthorizationStep)).Select(Function(_Step) VendorAuthorizationStep.ConvertModelStepToVMStep(_Step)).ToList()
    End Function

End Class
