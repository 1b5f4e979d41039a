' Backs an editing popup for peer group criteria settings, where each of thirteen criteria has an
' on/off flag and an optional priority number. The constructor loads the criteria from a
' Model.PeerGroupCriteriaSetting, and saving writes them back. Every setter marks the page dirty,
' so cancelling can ask before discarding edits, and turning a criterion off clears its priority.
' Saving runs in a fixed order: clear old validation errors, validate, compact the priorities into
' 1, 2, 3 and so on, copy them into the model, and persist it inside a transaction. It then closes
' the popup and raises SaveButtonPressed. Cancelling either closes at once or goes through a
' Yes/No/Cancel prompt whose Yes path reuses the save.
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework

#Region " PeerGroupCriteriaSettings "

''' <summary>
''' The dirty flag, read-only flag, validation error list, change notification and message box used
''' below are not declared in this class.
''' </summary>
Public Class PeerGroupCriteriaSettings
    Inherits ViewModelBase
#Region " Declarations "
    ''' <summary>
    ''' Controls whether the popup is shown; a successful save, a discard, or a cancel with nothing
    ''' to confirm sets it to False.
    ''' </summary>
    Private m_ShowPopup As Boolean

    ' Model

    Private m_ID As Integer

    ' Data Bindable Properties
    Private m_IsActive As Boolean?
    ''' <summary>
    ''' Kept for binding only: SetValues never loads it, and CopyValues stamps the model with
    ''' today's date instead of this value.
    ''' </summary>
    Private m_EffectiveDate As Date?
    ''' <summary>
    ''' Each criterion is a pair: an Active flag that starts False and a nullable priority that is
    ''' Nothing while the criterion is off or has not been numbered.
    ''' </summary>
    Private m_PopulationCenterActive As Boolean = False
    Private m_PopulationCenterPriority As Integer?
    Private m_GeographicAreaActive As Boolean = False
    Private m_GeographicAreaPriority As Integer?
    Private m_SalesVolumeActive As Boolean = False
    Private m_SalesVolumePriority As Integer?
    Private m_WICSalesActive As Boolean = False
    Private m_WICSalesPriority As Integer?
    Private m_NumberOfRegistersActive As Boolean = False
    Private m_NumberOfRegistersPriority As Integer?
    Private m_SquareFootageActive As Boolean = False
    Private m_SquareFootagePriority As Integer?
    Private m_StoreTypeActive As Boolean = False
    Private m_StoreTypePriority As Integer?
    Private m_HasScannersActive As Boolean = False
    ''' <summary>
    ''' Spelled without the plural, unlike its HasScannersPriority property; the model member uses
    ''' this same singular name.
    ''' </summary>
    Private m_HasScannerPriority As Integer?
    Private m_HasWICScannersActive As Boolean = False
    Private m_HasWICScannersPriority As Integer?
    Private m_Above50PercentActive As Boolean = False
    Private m_Above50PercentPriority As Integer?
    Private m_UniqueParticipantsServedActive As Boolean = False
    Private m_UniqueParticipantsServedPriority As Integer?
    Private m_SNAPSalesActive As Boolean = False
    Private m_SNAPSalesPriority As Integer?
    Private m_PreviouslyAuthorizedActive As Boolean = False
    Private m_PreviouslyAuthorizedPriority As Integer?

    ''' <summary>
    ''' The record being edited; it may be Nothing when the popup is opened for a new setting, in
    ''' which case CopyValues creates one at save time.
    ''' </summary>
    Private m_SettingsModel As Model.PeerGroupCriteriaSetting
#End Region

#Region " Properties "

    'model
    Public Property ID As Integer
        Set(value As Integer)
            ' No dirty mark and no change notification: ID is only carried from the model through
            ' to CopyValues.
            m_ID = value
        End Set
        Get
            Return m_ID
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            ' Notifies the binding so the popup's visibility follows the flag.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Marks the page dirty but raises no change notification, and neither SetValues nor CopyValues
    ''' reads or writes this value.
    ''' </summary>
    Public Property IsActive As Boolean?
        Get
            Return m_IsActive
        End Get
        Set(value As Boolean?)
            m_IsActive = value
            PageIsDirty = True
        End Set
    End Property

    Public Property EffectiveDate As Date?
        Get
            Return m_EffectiveDate
        End Get
        Set(value As Date?)
            m_EffectiveDate = value
            ' Editing the date counts as an unsaved change even though CopyValues does not use it.
            PageIsDirty = True
            RaisePropertyChanged("EffectiveDate")
        End Set
    End Property
    ''' <summary>
    ''' Every Active property below follows the same pattern: store the flag, clear the priority
    ''' when switching off, mark dirty, notify both names.
    ''' </summary>
    Public Property PopulationCenterActive As Boolean
        Get
            Return m_PopulationCenterActive
        End Get
        Set(value As Boolean)
            m_PopulationCenterActive = value
            ' Turning a criterion off writes Nothing straight to the priority field, bypassing the
            ' priority setter, so no notification for the priority would be raised without the
            ' second name below.
            If (Not value) Then
                m_PopulationCenterPriority = Nothing
            End If
            PageIsDirty = True
            ' Names both properties so the bound priority box empties when the criterion is
            ' switched off.
            RaisePropertyChanged("PopulationCenterActive", "PopulationCenterPriority")
        End Set
    End Property
    ''' <summary>
    ''' Any integer, including zero or a negative number, is accepted here; missing and duplicate
    ''' values are only caught by ValidateCheck at save time, and ReNumber rewrites the value before
    ''' it reaches the model.
    ''' </summary>
    Public Property PopulationCenterPriority As Integer?
        Get
            Return m_PopulationCenterPriority
        End Get
        Set(value As Integer?)
            m_PopulationCenterPriority = value
            PageIsDirty = True
            RaisePropertyChanged("PopulationCenterPriority")
        End Set
    End Property
    Public Property GeographicAreaActive As Boolean
        Get
            Return m_GeographicAreaActive
        End Get
        Set(value As Boolean)
            m_GeographicAreaActive = value
            If (Not value) Then
                m_GeographicAreaPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("GeographicAreaActive", "GeographicAreaPriority")
        End Set
    End Property
    Public Property GeographicAreaPriority As Integer?
        Get
            Return m_GeographicAreaPriority
        End Get
        Set(value As Integer?)
            m_GeographicAreaPriority = value
            PageIsDirty = True
            RaisePropertyChanged("GeographicAreaPriority")
        End Set
    End Property
    Public Property SalesVolumeActive As Boolean
        Get
            Return m_SalesVolumeActive
        End Get
        Set(value As Boolean)
            m_SalesVolumeActive = value
            If (Not value) Then
                m_SalesVolumePriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("SalesVolumeActive", "SalesVolumePriority")
        End Set
    End Property
    Public Property SalesVolumePriority As Integer?
        Get
            Return m_SalesVolumePriority
        End Get
        Set(value As Integer?)
            m_SalesVolumePriority = value
            PageIsDirty = True
            RaisePropertyChanged("SalesVolumePriority")
        End Set
    End Property
    Public Property WICSalesActive As Boolean
        Get
            Return m_WICSalesActive
        End Get
        Set(value As Boolean)
            m_WICSalesActive = value
            If (Not value) Then
                m_WICSalesPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("WICSalesActive", "WICSalesPriority")
        End Set
    End Property
    Public Property WICSalesPriority As Integer?
        Get
            Return m_WICSalesPriority
        End Get
        Set(value As Integer?)
            m_WICSalesPriority = value
            PageIsDirty = True
            RaisePropertyChanged("WICSalesPriority")
        End Set
    End Property
    Public Property NumberOfRegistersActive As Boolean
        Get
            Return m_NumberOfRegistersActive
        End Get
        Set(value As Boolean)
            m_NumberOfRegistersActive = value
            If (Not value) Then
                m_NumberOfRegistersPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("NumberOfRegistersActive", "NumberOfRegistersPriority")
        End Set
    End Property
    Public Property NumberOfRegistersPriority As Integer?
        Get
            Return m_NumberOfRegistersPriority
        End Get
        Set(value As Integer?)
            m_NumberOfRegistersPriority = value
            PageIsDirty = True
            RaisePropertyChanged("NumberOfRegistersPriority")
        End Set
    End Property
    Public Property SquareFootageActive As Boolean
        Get
            Return m_SquareFootageActive
        End Get
        Set(value As Boolean)
            m_SquareFootageActive = value
            If (Not value) Then
                m_SquareFootagePriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("SquareFootageActive", "SquareFootagePriority")
        End Set
    End Property
    Public Property SquareFootagePriority As Integer?
        Get
            Return m_SquareFootagePriority
        End Get
        Set(value As Integer?)
            m_SquareFootagePriority = value
            PageIsDirty = True
            RaisePropertyChanged("SquareFootagePriority")
        End Set
    End Property
    Public Property StoreTypeActive As Boolean
        Get
            Return m_StoreTypeActive
        End Get
        Set(value As Boolean)
            m_StoreTypeActive = value
            If (Not value) Then
                m_StoreTypePriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("StoreTypeActive", "StoreTypePriority")
        End Set
    End Property
    Public Property StoreTypePriority As Integer?
        Get
            Return m_StoreTypePriority
        End Get
        Set(value As Integer?)
            m_StoreTypePriority = value
            PageIsDirty = True
            RaisePropertyChanged("StoreTypePriority")
        End Set
    End Property
    Public Property HasScannersActive As Boolean
        Get
            Return m_HasScannersActive
        End Get
        Set(value As Boolean)
            m_HasScannersActive = value
            If (Not value) Then
                m_HasScannerPriority = Nothing
            End If
            PageIsDirty = True
            ' The notification must use the property name HasScannersPriority, not the singular
            ' field name, or the binding would not refresh.
            RaisePropertyChanged("HasScannersActive", "HasScannersPriority")
        End Set
    End Property
    Public Property HasScannersPriority As Integer?
        Get
            Return m_HasScannerPriority
        End Get
        Set(value As Integer?)
            m_HasScannerPriority = value
            PageIsDirty = True
            RaisePropertyChanged("HasScannersPriority")
        End Set
    End Property
    Public Property HasWICScannersActive As Boolean
        Get
            Return m_HasWICScannersActive
        End Get
        Set(value As Boolean)
            m_HasWICScannersActive = value
            If (Not value) Then
                m_HasWICScannersPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("HasWICScannersActive", "HasWICScannersPriority")
        End Set
    End Property
    Public Property HasWICScannersPriority As Integer?
        Get
            Return m_HasWICScannersPriority
        End Get
        Set(value As Integer?)
            m_HasWICScannersPriority = value
            PageIsDirty = True
            RaisePropertyChanged("HasWICScannersPriority")
        End Set
    End Property
    Public Property Above50PercentActive As Boolean
        Get
            Return m_Above50PercentActive
        End Get
        Set(value As Boolean)
            m_Above50PercentActive = value
            If (Not value) Then
                m_Above50PercentPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("Above50PercentActive", "Above50PercentPriority")
        End Set
    End Property
    Public Property Above50PercentPriority As Integer?
        Get
            Return m_Above50PercentPriority
        End Get
        Set(value As Integer?)
            m_Above50PercentPriority = value
            PageIsDirty = True
            RaisePropertyChanged("Above50PercentPriority")
        End Set
    End Property
    Public Property UniqueParticipantsServedActive As Boolean
        Get
            Return m_UniqueParticipantsServedActive
        End Get
        Set(value As Boolean)
            m_UniqueParticipantsServedActive = value
            If (Not value) Then
                m_UniqueParticipantsServedPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("UniqueParticipantsServedActive", "UniqueParticipantsServedPriority")
        End Set
    End Property
    Public Property UniqueParticipantsServedPriority As Integer?
        Get
            Return m_UniqueParticipantsServedPriority
        End Get
        Set(value As Integer?)
            m_UniqueParticipantsServedPriority = value
            PageIsDirty = True
            RaisePropertyChanged("UniqueParticipantsServedPriority")
        End Set
    End Property
    Public Property SNAPSalesActive As Boolean
        Get
            Return m_SNAPSalesActive
        End Get
        Set(value As Boolean)
            m_SNAPSalesActive = value
            If (Not value) Then
                m_SNAPSalesPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("SNAPSalesActive", "SNAPSalesPriority")
        End Set
    End Property
    Public Property SNAPSalesPriority As Integer?
        Get
            Return m_SNAPSalesPriority
        End Get
        Set(value As Integer?)
            m_SNAPSalesPriority = value
            PageIsDirty = True
            RaisePropertyChanged("SNAPSalesPriority")
        End Set
    End Property
    Public Property PreviouslyAuthorizedActive As Boolean
        Get
            Return m_PreviouslyAuthorizedActive
        End Get
        Set(value As Boolean)
            m_PreviouslyAuthorizedActive = value
            If (Not value) Then
                m_PreviouslyAuthorizedPriority = Nothing
            End If
            PageIsDirty = True
            RaisePropertyChanged("PreviouslyAuthorizedActive", "PreviouslyAuthorizedPriority")
        End Set
    End Property
    Public Property PreviouslyAuthorizedPriority As Integer?
        Get
            Return m_PreviouslyAuthorizedPriority
        End Get
        Set(value As Integer?)
            m_PreviouslyAuthorizedPriority = value
            PageIsDirty = True
            RaisePropertyChanged("PreviouslyAuthorizedPriority")
        End Set
    End Property

    ''' <summary>
    ''' Replacing the model through this setter does not reload the criteria properties; only the
    ''' constructor calls SetValues.
    ''' </summary>
    Public Property SettingsModel As Model.PeerGroupCriteriaSetting
        Get
            Return m_SettingsModel
        End Get
        Set(value As Model.PeerGroupCriteriaSetting)
            m_SettingsModel = value
            RaisePropertyChanged("SettingsModel")
        End Set
    End Property

#End Region

#Region "Events"
    Public Event SaveButtonPressed()
    Public Event CancelButtonPressed()
#End Region

#Region " Constructor "
    ''' <summary>
    ''' A Nothing model leaves every criterion off with no priority and ID 0; otherwise SetValues
    ''' loads the model's values and leaves the page clean.
    ''' </summary>
    Sub New(ByVal _SettingsModel As Model.PeerGroupCriteriaSetting)
        m_SettingsModel = _SettingsModel

        If (Not IsNothing(m_SettingsModel)) Then
            SetValues()
        End If
    End Sub
#End Region

#Region " Methods "
    ''' <summary>
    ''' Each read builds a new RelayCommand; the command parameter reaches OnSave but is not used
    ''' there.
    ''' </summary>
    Public ReadOnly Property BPSaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Ends either with the model saved and the popup closed, or with the error summary shown and
    ''' nothing saved.
    ''' </summary>
    Private Sub OnSave(ByVal NavigateTo As Object)
        ' Clearing first matters because ValidateCheck decides from the total count of
        ' ValidationErrors, so errors left over from an earlier attempt would fail this one.
        ClearAllValidationErrors()
        If (ValidateCheck() = True) Then
            ' Runs after validation has rejected missing or duplicate priorities among active
            ' criteria, and before CopyValues so the model receives the compacted numbers.
            ReNumber()
            CopyValues()
            ' If Save throws, Complete is skipped and disposing the scope rolls the transaction
            ' back; the exception then leaves OnSave before the page is marked clean or the popup
            ' closes.
            Using tx = New Transactions.TransactionScope()
                m_SettingsModel.Save()
                tx.Complete()
            End Using
            PageIsDirty = False
            ShowPopup = False
            ' Raised only after the save has completed and the popup has been hidden.
            RaiseEvent SaveButtonPressed()
        Else
            ' Failed validation leaves the popup open, the page dirty and the priorities as the
            ' user typed them, since ReNumber has not run.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    Private Sub OnCancel(ByVal value As Object)
        ' A read-only page, or one with no edits, closes immediately without prompting.
        If PageIsDirty AndAlso Not PageIsReadOnly Then
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf CancelConfirmation, False)
        Else
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' No discards the edits: the values stay in this object and are not copied to the model, but
    ''' the page is marked clean and the popup closes. Yes reuses OnSave, so failed validation keeps
    ''' the popup open with the error summary. Cancel, or any other result, changes nothing and
    ''' leaves the popup open.
    ''' </summary>
    Private Sub CancelConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.No Then
            ClearAllValidationErrors()
            ShowValidationErrorSummaryPopup = False
            PageIsDirty = False
            ShowPopup = False
        ElseIf e.Result = MessageBoxResult.Yes Then
            OnSave(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Compacts the priorities into consecutive numbers starting at 1 while keeping their relative
    ''' order, so gaps such as 2, 4, 9 do not reach the model.
    ''' </summary>
    Private Sub ReNumber()
        Dim lineNumber As Integer = 0
        ' Starts at 0 by default; it counts how many priorities have been renumbered so far.
        Dim newNumber As Integer
        ' Scans candidate values 0 through 99 in ascending order. A priority equal to the current
        ' value gets the next sequential number. Comparing a Nothing priority gives Nothing, which
        ' If treats as False, so criteria without a priority are never touched. Values below 0 or
        ' above 99 are not compacted and only receive the final increment.
        While lineNumber <= 99
            ' Only the first criterion in this ElseIf chain that matches a value is renumbered;
            ' the order matters only when two criteria share a value, which validation rejects for
            ' active ones. A renumbered value is at most the current lineNumber, so it can never
            ' match a later, larger lineNumber.
            If PopulationCenterPriority = lineNumber Then
                PopulationCenterPriority = newNumber
                newNumber += 1
            ElseIf SalesVolumePriority = lineNumber Then
                SalesVolumePriority = newNumber
                newNumber += 1
            ElseIf WICSalesPriority = lineNumber Then
                WICSalesPriority = newNumber
                newNumber += 1
            ElseIf SNAPSalesPriority = lineNumber Then
                SNAPSalesPriority = newNumber
                newNumber += 1
            ElseIf UniqueParticipantsServedPriority = lineNumber Then
                UniqueParticipantsServedPriority = newNumber
                newNumber += 1
            ElseIf NumberOfRegistersPriority = lineNumber Then
                NumberOfRegistersPriority = newNumber
                newNumber += 1
            ElseIf SquareFootagePriority = lineNumber Then
                SquareFootagePriority = newNumber
                newNumber += 1
            ElseIf GeographicAreaPriority = lineNumber Then
                GeographicAreaPriority = newNumber
                newNumber += 1
            ElseIf StoreTypePriority = lineNumber Then
                StoreTypePriority = newNumber
                newNumber += 1
            ElseIf HasScannersPriority = lineNumber Then
                HasScannersPriority = newNumber
                newNumber += 1
            ElseIf HasWICScannersPriority = lineNumber Then
                HasWICScannersPriority = newNumber
                newNumber += 1
            ElseIf Above50PercentPriority = lineNumber Then
                Above50PercentPriority = newNumber
                newNumber += 1
            ElseIf PreviouslyAuthorizedPriority = lineNumber Then
                PreviouslyAuthorizedPriority = newNumber
                newNumber += 1
            End If
            ' Advances through the candidate values whether or not any criterion matched.
            lineNumber += 1
        End While
        ' Shifts the 0-based result to start at 1. Example: priorities A=4, B=9 and C=2 become
        ' C=0, A=1 and B=2 in the loop, then C=1, A=2 and B=3 here. These assignments go through
        ' the setters, so the page is marked dirty and the bound boxes show the new numbers.
        If Not IsNothing(PopulationCenterPriority) Then PopulationCenterPriority = PopulationCenterPriority + 1
        If Not IsNothing(SalesVolumePriority) Then SalesVolumePriority = SalesVolumePriority + 1
        If Not IsNothing(WICSalesPriority) Then WICSalesPriority = WICSalesPriority + 1
        If Not IsNothing(SNAPSalesPriority) Then SNAPSalesPriority = SNAPSalesPriority + 1
        If Not IsNothing(UniqueParticipantsServedPriority) Then UniqueParticipantsServedPriority = UniqueParticipantsServedPriority + 1
        If Not IsNothing(NumberOfRegistersPriority) Then NumberOfRegistersPriority = NumberOfRegistersPriority + 1
        If Not IsNothing(SquareFootagePriority) Then SquareFootagePriority = SquareFootagePriority + 1
        If Not IsNothing(GeographicAreaPriority) Then GeographicAreaPriority = GeographicAreaPriority + 1
        If Not IsNothing(StoreTypePriority) Then StoreTypePriority = StoreTypePriority + 1
        If Not IsNothing(HasScannersPriority) Then HasScannersPriority = HasScannersPriority + 1
        If Not IsNothing(HasWICScannersPriority) Then HasWICScannersPriority = HasWICScannersPriority + 1
        If Not IsNothing(Above50PercentPriority) Then Above50PercentPriority = Above50PercentPriority + 1
        If Not IsNothing(PreviouslyAuthorizedPriority) Then PreviouslyAuthorizedPriority = PreviouslyAuthorizedPriority + 1
    End Sub

    ''' <summary>
    ''' Writes every criterion flag and priority into the model, creating a new model when none was
    ''' supplied.
    ''' </summary>
    Private Sub CopyValues()
        If (IsNothing(m_SettingsModel)) Then
            m_SettingsModel = New Model.PeerGroupCriteriaSetting()
        End If
        With m_SettingsModel
            ' A new model receives the ID left at 0 by the constructor.
            .ID = ID
            ' Always today's date, regardless of the EffectiveDate property.
            .EffectiveDate = Today.Date
            .PopulationCenterActive = PopulationCenterActive
            .PopulationCenterPriority = PopulationCenterPriority
            .SalesVolumeActive = SalesVolumeActive
            .SalesVolumePriority = SalesVolumePriority
            .WICSalesActive = WICSalesActive
            .WICSalesPriority = WICSalesPriority
            .SNAPSalesActive = SNAPSalesActive
            .SNAPSalesPriority = SNAPSalesPriority
            .UniqueParticipantsServedActive = UniqueParticipantsServedActive
            .UniqueParticipantsServedPriority = UniqueParticipantsServedPriority
            .NumberOfRegistersActive = NumberOfRegistersActive
            .NumberOfRegistersPriority = NumberOfRegistersPriority
            .SquareFootageActive = SquareFootageActive
            .SquareFootagePriority = SquareFootagePriority
            .GeographicAreaActive = GeographicAreaActive
            .GeographicAreaPriority = GeographicAreaPriority
            .StoreTypeActive = StoreTypeActive
            .StoreTypePriority = StoreTypePriority
            .HasScannersActive = HasScannersActive
            ' Maps the plural view-model property onto the model's singular HasScannerPriority
            ' member.
            .HasScannerPriority = HasScannersPriority
            .HasWICScannersActive = HasWICScannersActive
            .HasWICScannersPriority = HasWICScannersPriority
            .Above50PercentActive = Above50PercentActive
            .Above50PercentPriority = Above50PercentPriority
            .PreviouslyAuthorizedActive = PreviouslyAuthorizedActive
            .PreviouslyAuthorizedPriority = PreviouslyAuthorizedPriority
        End With
    End Sub

    ''' <summary>
    ''' Loads the model into the bindable properties through their setters, so change notifications
    ''' reach the view.
    ''' </summary>
    Private Sub SetValues()
        ID = m_SettingsModel.ID
        ' Each Active flag is assigned before its priority because setting the flag to False
        ' clears the priority; in the reverse order a stored priority would be lost. As a result,
        ' a priority stored alongside an inactive flag is kept.
        PopulationCenterActive = m_SettingsModel.PopulationCenterActive
        PopulationCenterPriority = m_SettingsModel.PopulationCenterPriority
        SalesVolumeActive = m_SettingsModel.SalesVolumeActive
        SalesVolumePriority = m_SettingsModel.SalesVolumePriority
        WICSalesActive = m_SettingsModel.WICSalesActive
        WICSalesPriority = m_SettingsModel.WICSalesPriority
        SNAPSalesActive = m_SettingsModel.SNAPSalesActive
        SNAPSalesPriority = m_SettingsModel.SNAPSalesPriority
        UniqueParticipantsServedActive = m_SettingsModel.UniqueParticipantsServedActive
        UniqueParticipantsServedPriority = m_SettingsModel.UniqueParticipantsServedPriority
        NumberOfRegistersActive = m_SettingsModel.NumberOfRegistersActive
        NumberOfRegistersPriority = m_SettingsModel.NumberOfRegistersPriority
        SquareFootageActive = m_SettingsModel.SquareFootageActive
        SquareFootagePriority = m_SettingsModel.SquareFootagePriority
        ' Unlike the other flags, the model's GeographicAreaActive is nullable here; when it is
        ' Nothing, the property keeps its current value, which is False for a fresh instance.
        If (Not IsNothing(m_SettingsModel.GeographicAreaActive)) Then
            GeographicAreaActive = m_SettingsModel.GeographicAreaActive.Value
        End If
        GeographicAreaPriority = m_SettingsModel.GeographicAreaPriority
        StoreTypeActive = m_SettingsModel.StoreTypeActive
        StoreTypePriority = m_SettingsModel.StoreTypePriority
        HasScannersActive = m_SettingsModel.HasScannersActive
        HasScannersPriority = m_SettingsModel.HasScannerPriority
        HasWICScannersActive = m_SettingsModel.HasWICScannersActive
        HasWICScannersPriority = m_SettingsModel.HasWICScannersPriority
        Above50PercentActive = m_SettingsModel.Above50PercentActive
        Above50PercentPriority = m_SettingsModel.Above50PercentPriority
        PreviouslyAuthorizedActive = m_SettingsModel.PreviouslyAuthorizedActive
        PreviouslyAuthorizedPriority = m_SettingsModel.PreviouslyAuthorizedPriority
        ' Reset last because every setter called above has marked the page dirty.
        PageIsDirty = False
    End Sub
    ''' <summary>
    ''' Adds errors to the shared validation list and returns True only when that list is empty
    ''' afterwards.
    ''' </summary>
    Private Function ValidateCheck() As Boolean
        Dim nums As List(Of Integer) = New List(Of Integer)

        ' Only active criteria are checked. Each active one without a priority adds its own error,
        ' all with the same message, and adds nothing to nums, so inactive or unnumbered criteria
        ' never take part in the duplicate check.
        If (PopulationCenterActive) Then
            If Not IsNothing(PopulationCenterPriority) Then
                nums.Add(PopulationCenterPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (SalesVolumeActive) Then
            If Not IsNothing(SalesVolumePriority) Then
                nums.Add(SalesVolumePriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (WICSalesActive) Then
            If Not IsNothing(WICSalesPriority) Then
                nums.Add(WICSalesPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (SNAPSalesActive) Then
            If Not IsNothing(SNAPSalesPriority) Then
                nums.Add(SNAPSalesPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (NumberOfRegistersActive) Then
            If Not IsNothing(NumberOfRegistersPriority) Then
                nums.Add(NumberOfRegistersPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (SquareFootageActive) Then
            If Not IsNothing(SquareFootagePriority) Then
                nums.Add(SquareFootagePriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (UniqueParticipantsServedActive) Then
            If Not IsNothing(UniqueParticipantsServedPriority) Then
                nums.Add(UniqueParticipantsServedPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (StoreTypeActive) Then
            If Not IsNothing(StoreTypePriority) Then
                nums.Add(StoreTypePriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (GeographicAreaActive) Then
            If Not IsNothing(GeographicAreaPriority) Then
                nums.Add(GeographicAreaPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (HasScannersActive) Then
            If Not IsNothing(HasScannersPriority) Then
                nums.Add(HasScannersPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (HasWICScannersActive) Then
            If Not IsNothing(HasWICScannersPriority) Then
                nums.Add(HasWICScannersPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (Above50PercentActive) Then
            If Not IsNothing(Above50PercentPriority) Then
                nums.Add(Above50PercentPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        If (PreviouslyAuthorizedActive) Then
            If Not IsNothing(PreviouslyAuthorizedPriority) Then
                nums.Add(PreviouslyAuthorizedPriority.Value)
            Else
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.PriorityValues, MessageType.Erratum)
            End If
        End If

        'Duplicate Number Validation
        For Each value As Integer In nums
            Dim i As Integer = value
            ' Counts how often this value occurs in the whole list; for nums 2, 5, 2 the first
            ' value gives a count of 2.
            Dim count As Integer = nums.Where(Function(item) item = i).Count
            If count > 1 Then
                ' Stops at the first duplicate, so at most one duplicate error is added however
                ' many values repeat.
                AddValidationError("PeerGroupCriteriaSettings", StringTable.Vendor.ValidationErrorMessages.DuplicatePriorityValues, MessageType.Erratum)
                Exit For
            End If
        Next

        ' Counts every error in the list, not just the ones added here, which is why OnSave clears
        ' the list before calling this.
        If ValidationErrors.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
End Class
#End Region
