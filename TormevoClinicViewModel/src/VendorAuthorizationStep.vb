''' <summary>
''' One step of a vendor's authorization (application, training, monitoring visit, ...) as the
''' vendor screens show it, wrapping the model's step.
''' </summary>
Public Class VendorAuthorizationStep
    Inherits ViewModelBase

    ''' <summary>
    ''' The wrapped model step. Every property below reads and writes this model directly, and no
    ''' other state is kept.
    ''' </summary>
    Private m_Step As Model.VendorAuthorizationStep

    Public Sub New(ByVal VendorAuthorizationStepModel As Model.VendorAuthorizationStep)
        m_Step = VendorAuthorizationStepModel
    End Sub

    ''' <summary>
    ''' A null model step gives Nothing, so ConvertModelStepsToVMSteps can put Nothing entries in
    ''' its list, one for each null step.
    ''' </summary>
    Public Shared Function ConvertModelStepToVMStep(ByVal ModelStep As Model.VendorAuthorizationStep) As VendorAuthorizationStep
        Return If(ModelStep Is Nothing, Nothing, New VendorAuthorizationStep(ModelStep))
    End Function

    Public ReadOnly Property VendorAuthorizationStepModel As Model.VendorAuthorizationStep
        Get
            Return m_Step
        End Get
    End Property

    ''' <summary>
    ''' Name of the step as the menus show it: the system-defined step's name, or the
    ''' user-defined one's.
    ''' </summary>
    Public ReadOnly Property CheckStepName As String
        Get
            ' The system-defined name wins when both lookups are set. The empty string when
            ' neither is set never equals a non-empty caption, so the StepName match in
            ' VendorAuthorization skips such a step.
            If m_Step.SystemDefinedVendorAuthorizationStep IsNot Nothing Then Return m_Step.SystemDefinedVendorAuthorizationStep.Name
            If m_Step.UserDefinedVendorAuthorizationStep IsNot Nothing Then Return m_Step.UserDefinedVendorAuthorizationStep.Name
            Return String.Empty
        End Get
    End Property

    Public Property VendorAuthorizationStepID As Integer
        Get
            ' After LoadChecklist rebuilds the list, OnCompleteStep finds the finished step again
            ' by this ID.
            Return m_Step.VendorAuthorizationStepID
        End Get
        Set(value As Integer)
            m_Step.VendorAuthorizationStepID = value
            RaisePropertyChanged("VendorAuthorizationStepID")
        End Set
    End Property

    Public Property VendorAuthorizationID As Integer
        Get
            Return m_Step.VendorAuthorizationID
        End Get
        Set(value As Integer)
            ' OnCompleteStep sets this to the shown authorization's ID before storing a
            ' user-defined step.
            m_Step.VendorAuthorizationID = value
            RaisePropertyChanged("VendorAuthorizationID")
        End Set
    End Property

    Public Property SystemDefinedVendorAuthorizationStepID As Integer
        Get
            Return m_Step.SystemDefinedVendorAuthorizationStepID
        End Get
        Set(value As Integer)
            m_Step.SystemDefinedVendorAuthorizationStepID = value
            RaisePropertyChanged("SystemDefinedVendorAuthorizationStepID")
        End Set
    End Property

    Public Property SystemDefinedVendorAuthorizationStep As Model.Lookup.SystemDefinedVendorAuthorizationStep
        Get
            Return m_Step.SystemDefinedVendorAuthorizationStep
        End Get
        Set(value As Model.Lookup.SystemDefinedVendorAuthorizationStep)
            ' Only this property's name is raised here. CheckStepName and IsSystemDefined also
            ' depend on this lookup but are not re-raised, so their bindings show old values until
            ' they are read again.
            m_Step.SystemDefinedVendorAuthorizationStep = value
            RaisePropertyChanged("SystemDefinedVendorAuthorizationStep")
        End Set
    End Property

    Public Property UserDefinedVendorAuthorizationStep As Model.Lookup.UserDefinedVendorAuthorizationStep
        Get
            Return m_Step.UserDefinedVendorAuthorizationStep
        End Get
        Set(value As Model.Lookup.UserDefinedVendorAuthorizationStep)
            m_Step.UserDefinedVendorAuthorizationStep = value
            RaisePropertyChanged("UserDefinedVendorAuthorizationStep")
        End Set
    End Property

    Public Property Comment As String
        Get
            ' For a system-defined step, OnCompleteStep passes this comment to the model's
            ' UpdateVendorAuthorizationStep.
            Return m_Step.Comment
        End Get
        Set(value As String)
            m_Step.Comment = value
            RaisePropertyChanged("Comment")
        End Set
    End Property

    Public Property CompletedByAppUserID As Integer
        Get
            Return m_Step.CompletedByAppUserID
        End Get
        Set(value As Integer)
            m_Step.CompletedByAppUserID = value
            RaisePropertyChanged("CompletedByAppUserID")
        End Set
    End Property

    Public Property CompletedDatetime As Date?
        Get
            Return m_Step.CompletedDatetime
        End Get
        Set(value As Date?)
            ' OnCompleteStep sets this, IsFinished and CompletedByAppUserID together, only on the
            ' user-defined path.
            m_Step.CompletedDatetime = value
            RaisePropertyChanged("CompletedDatetime")
        End Set
    End Property

    Public Property IsFinished As Boolean
        Get
            ' While this is True, CompleteStepCommand in VendorAuthorization cannot run for the
            ' step.
            Return m_Step.IsFinished
        End Get
        Set(value As Boolean)
            m_Step.IsFinished = value
            RaisePropertyChanged("IsFinished")
        End Set
    End Property

    ''' <summary>True when the step is one of the system-defined steps (not one a user defined).</summary>
    Public ReadOnly Property IsSystemDefined As Boolean
        Get
            ' Either the ID or the lookup object is enough to make a step system-defined. When the
            ' ID is null, OnCompleteStep takes the ID from the lookup object instead.
            Return m_Step.SystemDefinedVendorAuthorizationStepID.HasValue OrElse m_Step.SystemDefinedVendorAuthorizationStep IsNot Nothing
        End Get
    End Property
End Class
