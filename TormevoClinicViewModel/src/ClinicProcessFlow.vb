' Drives the clinic batch-process flow screen. The constructor stores the system process id, the
' CNDS button flag and the batch process group, then Initialize builds one picture or connector
' view model per batch group. Each of these shares a single MessageBoxVM and sends schedule
' requests to OnScheduleProcess. RestartProcess runs the model restart as a background task and
' then calls a reloader. By default the reloader is Reinitialize, which loads a fresh group,
' rebuilds every child and raises PropertyChanged so bindings see the new instances. The commands
' publish navigation events through the event aggregator.
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.PresentationServices
Imports Tormevo.Clinic.ViewModel.Events
Imports C = Tormevo.Model.Lookup

Public Class ClinicProcessFlow
    Inherits ProcessFlowVM
    Implements IProcessFlow

    Public Sub New(ByVal batchProcessGroup As Model.BatchProcessGroup)

        ' OnCalcProcessNavigate reads this id when it builds the detail view model.
        SystemProcessId = C.SystemProcesses.ClinicProcess
        ' Read only here, so later changes to EditWoman.BypassCnds have no effect until a new
        ' instance is built; Reinitialize does not recompute it.
        m_IsCndsButtonVisible = Not EditWoman.BypassCnds
        ' Must be assigned before Initialize, which reads a sub-group from it for every child view
        ' model.
        Me.m_BatchProcessGroup = batchProcessGroup

        Me.Initialize()

    End Sub

    Private Sub Initialize()

        ' A new shared instance is created each time Initialize runs, including from Reinitialize,
        ' so all children built in one pass report through the same message box.
        Me.MessageBoxVM = New MessageBoxVM

        ' Each child gets its batch group id, the matching sub-group looked up from
        ' m_BatchProcessGroup, and this flow as its owner.
        Me.StaffTrainingBatchProcessVM = New ProcessCalcPicture(C.BatchGroups.StaffTraining, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.StaffTraining), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ClinicEodCalcPictureVM = New ProcessCalcPicture(C.BatchGroups.ClinicEndofDay, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.ClinicEndofDay), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ClinicNutritionEducationPictureVM = New ProcessCalcPicture(C.BatchGroups.NutritionEducation, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.NutritionEducation), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ClinicAutoDialerPictureVM = New ProcessCalcPicture(C.BatchGroups.AutoDialer, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.AutoDialer), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ClinicCheckOutPictureVM = New ProcessCalcPicture(C.BatchGroups.ClinicCheckOut, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.ClinicCheckOut), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.ClinicorLocalAgencyThresholdOverflowVM = New ProcessCalcPicture(C.BatchGroups.ClinicorLocalAgencyThresholdOverflow, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.ClinicorLocalAgencyThresholdOverflow), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.CndsNightlyBatchProcessVM = New ProcessCalcPicture(C.BatchGroups.CndsUpdate, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.CndsUpdate), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.AutoEMailerPictureVM = New ProcessCalcPicture(C.BatchGroups.ClinicAutoEmailer, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.ClinicAutoEmailer), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        ' AutoSMS is the only child here that turns on IsScheduleCommandVisible.
        Me.AutoSMSPictureVM = New ProcessCalcPicture(C.BatchGroups.ClinicAutoSms, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.ClinicAutoSms), Me) With {.MessageBoxVM = Me.MessageBoxVM, .IsScheduleCommandVisible = True}

        ' Connectors take explicit sizes and directions. MAROtoWIC bends down, points left and
        ' hides its edit-settings button; EnvironmentalHealthLab bends and points the same way.
        Me.WICtoMARODualParticipationVM = New ProcessConnector(C.BatchGroups.WicToMARODualParticipation, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.WicToMARODualParticipation), Me) With {.Height = 80, .Width = 400, .MessageBoxVM = Me.MessageBoxVM}
        Me.MAROtoWICDualParticipationVM = New ProcessConnector(C.BatchGroups.MaroToWicDualParticipation, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.MaroToWicDualParticipation), Me) With {.Height = 60, .Width = 400, .DirectionToBend = ProcessConnector.BendDirection.Down, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .EditSettingsButtonVisible = False, .MessageBoxVM = Me.MessageBoxVM}
        Me.EnvironmentalHealthLabVM = New ProcessConnector(C.BatchGroups.EnvHealthLab, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.EnvHealthLab), Me) With {.MessageBoxVM = Me.MessageBoxVM, .Height = 80, .Width = 400, .DirectionToPoint = ProcessConnector.ConnectorDirection.Left, .DirectionToBend = ProcessConnector.BendDirection.Down}

        Me.DualParticipationBatchProcessVM = New ProcessCalcPicture(C.BatchGroups.DualParticipationInfoUpdate, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.DualParticipationInfoUpdate), Me) With {.MessageBoxVM = Me.MessageBoxVM}
        Me.TelehealthPortalDataCleanupPictureVM = New ProcessCalcPicture(C.BatchGroups.TelehealthPortalDataCleanup, Me.m_BatchProcessGroup.GetBatchProcessGroup(C.BatchGroups.TelehealthPortalDataCleanup), Me) With {.MessageBoxVM = Me.MessageBoxVM}

        ' Handlers are attached to the instances just created, so each Initialize pass wires up
        ' its own new set of children.
        AddHandler StaffTrainingBatchProcessVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ClinicEodCalcPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ClinicNutritionEducationPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ClinicAutoDialerPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler AutoEMailerPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ClinicCheckOutPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler ClinicorLocalAgencyThresholdOverflowVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler CndsNightlyBatchProcessVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler EnvironmentalHealthLabVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler WICtoMARODualParticipationVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler MAROtoWICDualParticipationVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler AutoSMSPictureVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler DualParticipationBatchProcessVM.OnScheduleTask, AddressOf OnScheduleProcess
        AddHandler TelehealthPortalDataCleanupPictureVM.OnScheduleTask, AddressOf OnScheduleProcess

    End Sub

    ''' <summary>
    ''' Starts from the base decision and can only narrow it, for CndsUpdate alone. For example,
    ''' base True with CndsUpdate and m_IsCndsButtonVisible False gives False. Any other group
    ''' returns the base result unchanged.
    ''' </summary>
    Public Overrides Function IsRestartableProcessVisible(restartableProcId As C.BatchGroups) As Boolean

        Dim eligibleToRestart As Boolean = MyBase.IsRestartableProcessVisible(restartableProcId)

        If eligibleToRestart And restartableProcId = C.BatchGroups.CndsUpdate Then
            eligibleToRestart = m_IsCndsButtonVisible
        End If

        Return eligibleToRestart

    End Function

    ''' <summary>
    ''' Default reloader after a restart. It loads the clinic group through the factory, rebuilds
    ''' all children, and then raises a notification per property, because the auto-properties below
    ''' raise no change events of their own.
    ''' </summary>
    Private Sub Reinitialize()
        Me.m_BatchProcessGroup = New Model.BatchProcessGroupFactory().GetBatchFlowProcessGroup(C.SystemProcesses.ClinicProcess)
        Me.Initialize()
        RaisePropertyChanged("ClinicEodCalcPictureVM")
        RaisePropertyChanged("StaffTrainingBatchProcessVM")
        RaisePropertyChanged("ClinicNutritionEducationPictureVM")
        RaisePropertyChanged("ClinicAutoDialerPictureVM")
        RaisePropertyChanged("ClinicCheckOutPictureVM")
        RaisePropertyChanged("ClinicorLocalAgencyThresholdOverflowVM")
        RaisePropertyChanged("CndsNightlyBatchProcessVM")
        RaisePropertyChanged("AutoEMailerPictureVM")
        RaisePropertyChanged("AutoSMSPictureVM")
        RaisePropertyChanged("WICtoMARODualParticipationVM")
        RaisePropertyChanged("MAROtoWICDualParticipationVM")
        RaisePropertyChanged("EnvironmentalHealthLabVM")
        RaisePropertyChanged("DualParticipationBatchProcessVM")
        RaisePropertyChanged("TelehealthPortalDataCleanupPictureVM")
    End Sub

    ''' <summary>
    ''' The command parameter must be a BatchGroups value, because CType fails on anything else. The
    ''' flow then navigates to a single-process detail view for that group under this flow's system
    ''' process id.
    ''' </summary>
    Private Sub OnCalcProcessNavigate(ByVal o As Object)
        Dim command As NavigationManagerNavigateEvent
        Dim payload As NavMgrNavigationPayload

        command = EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)
        payload = New NavMgrNavigationPayload

        payload.View = "BatchProcessDetail"
        payload.ViewModel = New BatchProcessDetail(BatchProcessDetail.BatchType.SingleProcess, CType(o, C.BatchGroups), Me.SystemProcessId)
        command.Publish(payload)
    End Sub

    ''' <summary>
    ''' Publishes the back event with no payload; the parameter is ignored.
    ''' </summary>
    Private Shared Sub OnBackNavigate(ByVal o As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    ''' <summary>
    ''' Lets a caller supply its own reload step after the restart; without one, this flow rebuilds
    ''' itself.
    ''' </summary>
    Public Sub RestartProcess(ByVal group As Model.Lookup.BatchGroups, ByVal reloader As ReinitializeProcessFlowDelegate) Implements IProcessFlow.RestartProcess

        If reloader Is Nothing Then reloader = New ReinitializeProcessFlowDelegate(AddressOf Reinitialize)

        ' The restart of the given group is passed as the only task, and the reloader is passed as
        ' the completion callback.
        Me.StartAsynchronousTasksWithCallBack(New Action() {Sub() Model.BatchProcessGroup.RestartProcess(group)}, New Action(AddressOf reloader.Invoke))

    End Sub

    ''' <summary>
    ''' Each read creates a new RelayCommand, so bindings should not expect the same instance twice.
    ''' </summary>
    Public ReadOnly Property DrillDownToCalcDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCalcProcessNavigate)
        End Get

    End Property

    Public ReadOnly Property BackCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnBackNavigate)
        End Get
    End Property

    ''' <summary>
    ''' Routes to OnFileProcessNavigate, which is inherited because this class does not declare it.
    ''' </summary>
    Public ReadOnly Property DrillDownToDetailCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnFileProcessNavigate)
        End Get

    End Property

    ''' <summary>
    ''' Set once in the constructor from EditWoman.BypassCnds and used only to gate CndsUpdate
    ''' restart visibility.
    ''' </summary>
    Private m_IsCndsButtonVisible As Boolean
    Public Property StaffTrainingBatchProcessVM As ProcessCalcPicture
    Public Property ClinicEodCalcPictureVM As ProcessCalcPicture
    Public Property HighRiskUpdatePictureVM As ProcessCalcPicture
    Public Property ClinicNutritionEducationPictureVM As ProcessCalcPicture
    Public Property ClinicAutoDialerPictureVM As ProcessCalcPicture
    Public Property ClinicCheckOutPictureVM As ProcessCalcPicture
    Public Property ClinicorLocalAgencyThresholdOverflowVM As ProcessCalcPicture
    Public Property CndsNightlyBatchProcessVM As ProcessCalcPicture
    Public Property EnvironmentalHealthLabVM As ProcessConnector
    Public Property AutoEMailerPictureVM As ProcessCalcPicture
    Public Property AutoSMSPictureVM As ProcessCalcPicture
    Public Property WICtoMARODualParticipationVM As ProcessConnector
    Public Property MAROtoWICDualParticipationVM As ProcessConnector
    Public Property DualParticipationBatchProcessVM As ProcessCalcPicture
    Public Property TelehealthPortalDataCleanupPictureVM As ProcessCalcPicture
End Class
