' Runs a popup wizard with up to two steps for issuing infant special formula: first from local
' inventory, then from the formula warehouse. The summary and the two issuance child view models
' are created lazily, and only when configuration or the first monthly prescription allows it.
' Next validates the whole wizard, then either moves to the warehouse step or sets Result to Ok,
' publishes FormulaWizardOnCompleteEvent and closes. After completion, the shared
' CreateFormulaWizardChanges turns an Ok wizard into food instruments and formula orders on a
' FoodIssuanceParameter. FormulaWizardHelper carries one month's prescription data, and only the
' first entry drives eligibility, the summary and the error month header.
Imports Tormevo.Framework
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Published with a Nothing payload on both completion and cancellation, so subscribers tell the
''' outcome apart by reading FormulaWizard.Result.
''' </summary>
Public Class FormulaWizardOnCompleteEvent
    Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of Object)
End Class
Public Class FormulaWizard
    Inherits ViewModelBase

#Region "Fields"
    Public Enum PopupResultEnum
        Ok
        Cancel
    End Enum

    Private m_MonthlyFormulaPrescriptions As IList(Of FormulaWizardHelper)
    Private m_Family As Model.Family
    Private m_CanIssueFromFormulaWarehouse As Boolean
    Private m_CanIssueFromLocalInventory As Boolean
    Private m_NumberOfNavigations As Integer
    Private m_CurrentNavigationIndex As Integer
    Private m_IsOnReturnFormula As Boolean
    ''' <summary>
    ''' Stays Cancel unless OnNext completes the wizard, so a wizard closed any other way counts as
    ''' cancelled in CreateFormulaWizardChanges.
    ''' </summary>
    Public Property Result As PopupResultEnum = PopupResultEnum.Cancel
    Private m_ShowPopup As Boolean
    Private m_FormulaWizardSummary As FormulaWizardSummary
    Private m_LocalInventoryIssuance As LocalInventoryIssuance
    Private m_FormulaWarehouseIssuance As FormulaWarehouseIssuance
    ''' <summary>
    ''' True means the local inventory step is current. Popup opening resets it from
    ''' CanIssueFromLocalInventory.
    ''' </summary>
    Private m_ShowLocalInventoryIssuance As Boolean = True
    Private m_IsNextEnabled As Boolean = True
    Private m_IsPreviousEnabled As Boolean

#End Region
#Region "Constructors"
    Sub New(ByVal Family As Model.Family, ByVal MonthlyFormulaPrescriptions As IList(Of FormulaWizardHelper), MessageBoxVM As MessageBoxVM, OnReturnFormula As Boolean)
        m_Family = Family
        m_MonthlyFormulaPrescriptions = MonthlyFormulaPrescriptions
        Me.MessageBoxVM = MessageBoxVM
        m_CanIssueFromFormulaWarehouse = SystemConfiguration.Current.CanIssueFromFormulaWarehouse
        ' Eligibility comes from the first month entry only. A Nothing or empty list gives False,
        ' which also keeps FormulaWizardSummary and LocalInventoryIssuance Nothing for the
        ' wizard's lifetime.
        m_CanIssueFromLocalInventory = (MonthlyFormulaPrescriptions IsNot Nothing AndAlso MonthlyFormulaPrescriptions.Count <> 0) AndAlso MonthlyFormulaPrescriptions(0).IsEligibleForBenefits AndAlso MonthlyFormulaPrescriptions(0).IsCanIssueFromLocalInventory
        ListenforErrorChanges = True
        m_IsOnReturnFormula = OnReturnFormula
    End Sub
#End Region

    Public Overrides Sub Unload()
        ' Uses the fields rather than the lazy properties, so unloading never creates a child view
        ' model just to unload it.
        If m_FormulaWarehouseIssuance IsNot Nothing Then m_FormulaWarehouseIssuance.Unload()
        If m_LocalInventoryIssuance IsNot Nothing Then m_LocalInventoryIssuance.Unload()
        MyBase.Unload()
    End Sub

    Public ReadOnly Property ShowFormulaWizardSummary As Boolean
        Get
            Return (FormulaWizardSummary IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property CanIssueFromLocalInventory As Boolean
        Get
            Return m_CanIssueFromLocalInventory
        End Get
    End Property

    Public ReadOnly Property CanIssueFromFormulaWarehouse As Boolean
        Get
            Return m_CanIssueFromFormulaWarehouse
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' Opening resets to the first available step: the local step when allowed, otherwise
            ' the warehouse step with Previous disabled. It also recalculates whichever summaries
            ' exist.
            If value = True Then
                ShowLocalInventoryIssuance = CanIssueFromLocalInventory
                If LocalInventoryIssuance IsNot Nothing Then
                    LocalInventoryIssuance.RecalculateSummary()
                End If
                If FormulaWarehouseIssuance IsNot Nothing Then
                    FormulaWarehouseIssuance.RecalculateSummary()
                End If
            End If
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public ReadOnly Property FormulaWizardSummary As FormulaWizardSummary
        Get
            If m_FormulaWizardSummary Is Nothing AndAlso CanIssueFromLocalInventory Then
                m_FormulaWizardSummary = New FormulaWizardSummary(m_MonthlyFormulaPrescriptions(0).PrescribedFormulas, m_IsOnReturnFormula)
                ' Any change to an issued quantity revalidates the whole wizard, so errors track
                ' edits immediately.
                AddHandler m_FormulaWizardSummary.OnFormulaIssuedQuantityChanged, AddressOf CheckPreSaveValidation

            End If
            Return m_FormulaWizardSummary
        End Get
    End Property

    Public ReadOnly Property LocalInventoryIssuance As LocalInventoryIssuance
        Get
            If m_LocalInventoryIssuance Is Nothing AndAlso CanIssueFromLocalInventory Then
                m_LocalInventoryIssuance = New LocalInventoryIssuance(FormulaWizardSummary) With {.AppPermissionCode = 10116}
                m_LocalInventoryIssuance.FamilyID = m_Family.ID
            End If
            Return m_LocalInventoryIssuance
        End Get
    End Property

    Public ReadOnly Property FormulaWarehouseIssuance As FormulaWarehouseIssuance
        Get
            ' Created only when system configuration allows warehouse issuance, independently of
            ' local inventory eligibility.
            If m_FormulaWarehouseIssuance Is Nothing AndAlso CanIssueFromFormulaWarehouse Then
                m_FormulaWarehouseIssuance = New FormulaWarehouseIssuance(m_Family, FormulaWizardSummary, m_MonthlyFormulaPrescriptions) With {.AppPermissionCode = 10116}
                AddHandler m_FormulaWarehouseIssuance.OnFormulaIssuedQuantityChanged, AddressOf CheckPreSaveValidation

            End If
            Return m_FormulaWarehouseIssuance
        End Get
    End Property

    Public Property ShowLocalInventoryIssuance As Boolean
        Get
            Return m_ShowLocalInventoryIssuance
        End Get
        Private Set(ByVal value As Boolean)
            m_ShowLocalInventoryIssuance = value
            ' Entering the local step disables Previous and enables Next. Leaving it enables
            ' Previous only if there is a local step to return to, and leaves Next unchanged.
            If value = True Then
                IsPreviousEnabled = False
                IsNextEnabled = True
            Else
                IsPreviousEnabled = CanIssueFromLocalInventory
            End If
            RaisePropertyChanged("ShowLocalInventoryIssuance")
        End Set
    End Property

    Public Property IsNextEnabled As Boolean
        Get
            Return m_IsNextEnabled
        End Get
        Set(value As Boolean)
            m_IsNextEnabled = value
            RaisePropertyChanged("IsNextEnabled")
        End Set
    End Property

    Public Property IsPreviousEnabled As Boolean
        Get
            Return m_IsPreviousEnabled
        End Get
        Set(value As Boolean)
            m_IsPreviousEnabled = value
            RaisePropertyChanged("IsPreviousEnabled")
        End Set
    End Property

    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of Tuple(Of String, MessageType))
        Get
            ' Reading this getter may create the child view models lazily. Their errors are
            ' appended after the wizard's own.
            Dim ret = MyBase.ValidationErrors
            If LocalInventoryIssuance IsNot Nothing Then
                ret = ret.Concat(LocalInventoryIssuance.ValidationErrors)
            End If
            If FormulaWarehouseIssuance IsNot Nothing Then
                ret = ret.Concat(FormulaWarehouseIssuance.ValidationErrors)
            End If
            Return ret
        End Get
    End Property

    Public ReadOnly Property CanIssue As Boolean
        Get
            ' True if any local summary entry has a nonzero quantity, or any warehouse month holds
            ' a nonzero entry. For example, months [[(A,0)],[(B,2)]] give True because of B's 2.
            If FormulaWizardSummary IsNot Nothing AndAlso FormulaWizardSummary.IssuanceSummary.Where(Function(_Item As Tuple(Of FoodSubcategory, Integer)) _Item.Item2 <> 0).FirstOrDefault IsNot Nothing Then
                Return True
            End If
            If FormulaWarehouseIssuance IsNot Nothing AndAlso FormulaWarehouseIssuance.IssuanceSummary.Where(Function(_Item As List(Of Tuple(Of FoodSubcategory, Integer))) As Boolean
                                                                                                                 Return _Item.Where(Function(_Item1 As Tuple(Of FoodSubcategory, Integer)) _Item1.Item2 <> 0).FirstOrDefault IsNot Nothing
                                                                                                             End Function).FirstOrDefault IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Overrides Sub CheckPreSaveValidation()
        ' Clears the wizard's own errors first. A formula with 9 issued against 8 prescribed then
        ' adds one error naming the first month's header and the formula.
        ClearAllValidationErrors()

        If FormulaWizardSummary IsNot Nothing Then
            For Each _Item In FormulaWizardSummary.Formulas
                If _Item.TotalIssued > _Item.TotalPrescribed Then
                    Dim ParticipationMonth As String = String.Empty
                    If (m_MonthlyFormulaPrescriptions IsNot Nothing AndAlso
                        m_MonthlyFormulaPrescriptions.Count <> 0 AndAlso
                        m_MonthlyFormulaPrescriptions(0) IsNot Nothing) Then
                        ParticipationMonth = m_MonthlyFormulaPrescriptions(0).ParticipationMonthHeader
                    End If
                    AddValidationError("Requested", String.Format(StringTable.Food.FoodInstrument.ValidationErrorMessages.RequestedQuantityGreaterThanPrescribed, ParticipationMonth, _Item.FormulaName), MessageType.Erratum)
                End If
            Next
        End If
        If LocalInventoryIssuance IsNot Nothing Then
            LocalInventoryIssuance.CheckPreSaveValidation()
        End If
        ' The warehouse step is validated only while it is shown. On the local step its errors are
        ' cleared so they do not appear in the aggregated ValidationErrors before that step is
        ' reached.
        If ShowLocalInventoryIssuance = False Then
            If FormulaWarehouseIssuance IsNot Nothing Then
                FormulaWarehouseIssuance.CheckPreSaveValidation()
            End If
        ElseIf FormulaWarehouseIssuance IsNot Nothing Then
            FormulaWarehouseIssuance.ClearAllValidationErrors()
        End If
    End Sub

    Private Sub OnPrevious(ByVal NavigateTo As Object)
        ' Previous only leads back to the local step; the setter then disables Previous and
        ' re-enables Next.
        If Not ShowLocalInventoryIssuance Then
            ShowLocalInventoryIssuance = True
        End If

    End Sub

    Private Sub OnNext(ByVal NavigateTo As Object)
        CheckPreSaveValidation()
        ' The error summary is shown only when validation failed, and a failure keeps the wizard
        ' on its current step.
        IsValidationErrorSummaryVisible = Not IsValid
        If IsValid Then
            ' From the local step, Next advances when a warehouse step exists. Otherwise,
            ' including from the warehouse step, it completes with Ok.
            If ShowLocalInventoryIssuance AndAlso FormulaWarehouseIssuance IsNot Nothing Then
                ShowLocalInventoryIssuance = False
                FormulaWarehouseIssuance.RefreshDisplay()
            Else
                Result = PopupResultEnum.Ok
                EventAggregatorservice.EventService.GetEvent(Of FormulaWizardOnCompleteEvent).Publish(Nothing)
                ShowPopup = False
            End If
        End If
    End Sub

    Private Sub OnCancel(ByVal NavigateTo As Object)
        ' Prompts only when a child has unsaved edits, the page is editable and the wizard is not
        ' on return formula. Every other case is handled exactly as if No were pressed.
        If ((LocalInventoryIssuance IsNot Nothing AndAlso LocalInventoryIssuance.PageIsDirty) OrElse
            (FormulaWarehouseIssuance IsNot Nothing AndAlso FormulaWarehouseIssuance.PageIsDirty)) AndAlso Not PageIsReadOnly AndAlso m_IsOnReturnFormula = False Then
            ShowMessageBox(StringTable.GeneralCancelMessage,
                           "Confirm Save",
                           MessageBoxButton.YesNoCancel,
                           MessageBoxImage.Exclamation,
                           AddressOf OnCancelConfirmation,
                           False)
        Else
            Dim e As New MessageBoxButtonPressedEventArgs(MessageBoxResult.No)
            OnCancelConfirmation(e)
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Yes tries to complete through OnNext, which closes only if validation passes. No closes
        ' with Cancel. Any other answer leaves the wizard open.
        If e.Result = MessageBoxResult.Yes Then
            OnNext(Nothing)
        ElseIf e.Result = MessageBoxResult.No Then
            Result = PopupResultEnum.Cancel
            EventAggregatorservice.EventService.GetEvent(Of FormulaWizardOnCompleteEvent).Publish(Nothing)
            ShowPopup = False
        End If
    End Sub

    Private Shared Function CreateInfantSpecialFormulaFoodInstrument(ByVal Helper As FoodInstrumentIssuancePreviewHelper,
                                                                     ByVal Details As IList(Of Tuple(Of FoodSubcategory, Decimal)),
                                                                     ByVal FamilyID As Integer,
                                                                     ByVal PrintName As String,
                                                                     ByVal FirstName As String,
                                                                     ByVal LastName As String) As FoodInstrument
        ' Use dates come from the prepared preview helper's FDTU and LDTU, issue date is now, the
        ' clinic is the current one, and the status is Created.
        Dim ret As New FoodInstrument With {.FirstUseDate = CType(Helper.FDTU, Date?),
                                            .LastUseDate = CType(Helper.LDTU, Date?),
                                            .IssuedDate = CType(TormevoDateTime.Now, Date?),
                                            .PrintName = PrintName,
                                            .FirstName = FirstName,
                                            .LastName = LastName,
                                            .FamilyID = FamilyID,
                                            .ClinicID = Model.Clinic.Current.ID,
                                            .ctFICreationStatusID = FoodInstrumentCreationStatus.Created
                                            }
        ' Each detail's subcategory ID goes through ConvertFoodSubcategoryIDBack, and its
        ' or-option flag is derived from the same ID.
        For Each _Detail In Details
            ret.FoodInstrumentDetails.Add(New FoodInstrumentDetail With {.FoodSubcategoryID = FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(_Detail.Item1.ID),
                                          .Quantity = _Detail.Item2,
                                          .IsOrOptionSelected = FoodPrescriptionDetail.IsOrOptionUtilized(_Detail.Item1.ID)})
        Next
        Return ret
    End Function


    Public Shared Sub CreateFormulaWizardChanges(ByRef FIParameter As FoodIssuanceParameter, Wizard As FormulaWizard, AggregationHelper As FamilyAggregationHelper, FamilyID As Integer, ParentGuardian1Name As String, ParentGuardian1FirstName As String, ParentGuardian1LastName As String)
        ' Does nothing unless the wizard completed with Ok. Each name part falls back separately
        ' to the parent or guardian value when the foster child value is empty.
        If Wizard IsNot Nothing AndAlso Wizard.Result = FormulaWizard.PopupResultEnum.Ok Then
            Dim NameForInfantSpecialFormula = AggregationHelper.FosterChildName
            If NameForInfantSpecialFormula = String.Empty Then
                NameForInfantSpecialFormula = ParentGuardian1Name
            End If
            Dim FirstNameForInfantSpecialFormula = AggregationHelper.FosterChildFirstName
            If FirstNameForInfantSpecialFormula = String.Empty Then
                FirstNameForInfantSpecialFormula = ParentGuardian1FirstName
            End If
            Dim LastNameForInfantSpecialFormula = AggregationHelper.FosterChildLastName
            If LastNameForInfantSpecialFormula = String.Empty Then
                LastNameForInfantSpecialFormula = ParentGuardian1LastName
            End If
            If Wizard.LocalInventoryIssuance IsNot Nothing Then
                ' Local inventory yields at most one food instrument, for the start issuance
                ' month, built from the products with a nonzero requested quantity converted to
                ' ounces.
                Dim ProductsTobeCreatedFromInventory = Wizard.LocalInventoryIssuance.ProductInventories.Where(Function(_Item As LocalInventoryIssuance.ProductInventoryHelper) _Item.Requested <> 0)
                If ProductsTobeCreatedFromInventory IsNot Nothing AndAlso ProductsTobeCreatedFromInventory.Count <> 0 Then
                    Dim Details As New List(Of Tuple(Of FoodSubcategory, Decimal))
                    For Each _Item In ProductsTobeCreatedFromInventory
                        Details.Add(New Tuple(Of FoodSubcategory, Decimal)(_Item.FoodSubcategory,
                                                                           _Item.FoodSubcategory.ConvertToOunces(_Item.Requested,
                                                                                                                 AggregationHelper.PreparedFoodInstruments(AggregationHelper.StartIssuanceMonthIndex).FDTU,
                                                                                                                 TormevoDateTime.Now)))
                    Next
                    Dim FoodInstrument = CreateInfantSpecialFormulaFoodInstrument(AggregationHelper.PreparedFoodInstruments(AggregationHelper.StartIssuanceMonthIndex), Details, FamilyID, NameForInfantSpecialFormula, FirstNameForInfantSpecialFormula, LastNameForInfantSpecialFormula)
                    FIParameter.FoodInstrumentsLocalInventory.Add(FoodInstrument)
                    ' The instrument is added to the parameter before the local issuance records
                    ' its inventory products on that same parameter.
                    Wizard.LocalInventoryIssuance.CreateProductFromInventory(FIParameter)
                End If
            End If
            If Wizard.FormulaWarehouseIssuance IsNot Nothing Then
                Dim _MonthListIndex = 0
                ' IssuanceSummary is indexed from 0 alongside the month range. With start 2 and
                ' end 4, months 2, 3 and 4 read summary entries 0, 1 and 2.
                For _Index As Integer = AggregationHelper.StartIssuanceMonthIndex To AggregationHelper.EndIssuanceMonthIndex

                    ' A month is skipped when no prepared instrument or summary entry exists for
                    ' it, or the entry is empty. The summary index still advances, so later months
                    ' keep their pairing.
                    If AggregationHelper.PreparedFoodInstruments.Count > _Index AndAlso
                        Wizard.FormulaWarehouseIssuance.IssuanceSummary.Count > _MonthListIndex AndAlso
                        Wizard.FormulaWarehouseIssuance.IssuanceSummary(_MonthListIndex) IsNot Nothing AndAlso
                        Wizard.FormulaWarehouseIssuance.IssuanceSummary(_MonthListIndex).Count <> 0 Then

                        Dim Details As New List(Of Tuple(Of FoodSubcategory, Decimal))
                        For Each _Item In Wizard.FormulaWarehouseIssuance.IssuanceSummary(_MonthListIndex)
                            Details.Add(New Tuple(Of FoodSubcategory, Decimal)(_Item.Item1,
                                                                               _Item.Item1.ConvertToOunces(_Item.Item2,
                                                                                                           AggregationHelper.PreparedFoodInstruments(_Index).FDTU,
                                                                                                           TormevoDateTime.Now)))
                        Next
                        Dim FoodInstrument = CreateInfantSpecialFormulaFoodInstrument(AggregationHelper.PreparedFoodInstruments(_Index), Details, FamilyID, NameForInfantSpecialFormula, FirstNameForInfantSpecialFormula, LastNameForInfantSpecialFormula)
                        FIParameter.FoodInstrumentsFormulaWarehouse.Add(FoodInstrument)
                        ' Each warehouse month gets its own food instrument plus a formula order
                        ' built from it.
                        Dim FormulaOrder = Wizard.FormulaWarehouseIssuance.CreateFormulaOrder(FoodInstrument, FamilyID)
                        FIParameter.FormulaOrderFormulaWarehouse.Add(FormulaOrder)
                    End If
                    _MonthListIndex += 1
                Next
            End If
        End If
    End Sub

#Region "Commands"

    Public ReadOnly Property PreviousCommand() As ICommand
        Get
            ' A new command is built on every read. Previous and Next are both disabled on
            ' read-only pages, while Cancel is always executable.
            Return New RelayCommand(AddressOf OnPrevious, Function(a) Not PageIsReadOnly AndAlso IsPreviousEnabled)
        End Get
    End Property
    Public ReadOnly Property NextCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNext, Function(a) Not PageIsReadOnly AndAlso IsNextEnabled)
        End Get
    End Property
    Public ReadOnly Property FormulaWizardCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Immutable per-month input to the wizard. The wizard reads the header, eligibility, local
''' inventory flag and prescribed formulas from the first entry only.
''' </summary>
Public Class FormulaWizardHelper
    Private m_ParticipationMonthHeader As String
    Private m_CanIssueFromLocalInventory As Boolean
    Private m_IsEligibleForBenefits As Boolean
    Private m_PrescribedFormulas As IList(Of Tuple(Of FoodSubcategory, Integer))

    Public Sub New(ByVal MonthHeader As String,
                   ByVal IsEligibleForBenefits As Boolean,
                   ByVal PrescribedFormulas As IList(Of Tuple(Of FoodSubcategory, Integer)),
                   ByVal CanIssueFromLocalInventory As Boolean)
        m_ParticipationMonthHeader = MonthHeader
        m_IsEligibleForBenefits = IsEligibleForBenefits
        m_PrescribedFormulas = PrescribedFormulas
        m_CanIssueFromLocalInventory = CanIssueFromLocalInventory
    End Sub

    Public ReadOnly Property ParticipationMonthHeader As String
        Get
            Return m_ParticipationMonthHeader
        End Get
    End Property

    Public ReadOnly Property IsCanIssueFromLocalInventory As Boolean
        Get
            Return m_CanIssueFromLocalInventory
        End Get
    End Property

    Public ReadOnly Property IsEligibleForBenefits As Boolean
        Get
            Return m_IsEligibleForBenefits
        End Get
    End Property

    Public ReadOnly Property PrescribedFormulas As IList(Of Tuple(Of FoodSubcategory, Integer))
        Get
            Return m_PrescribedFormulas
        End Get
    End Property

End Class
