''' <summary>
''' Screen of the current vendor's authorization checklist: the steps of its current (or, while it
''' is reauthorizing, its reauthorization) vendor authorization.
''' </summary>
Public Class VendorAuthorization
    Inherits ViewModelBase

    ''' <summary>Shows the checklist.</summary>
    Public Sub New()
    End Sub

    ''' <summary>Shows the checklist opened at the step of that caption ("Schedule Training", "Training Completed").</summary>
    Public Sub New(ByVal StepName As String)
        Me.StepName = StepName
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
