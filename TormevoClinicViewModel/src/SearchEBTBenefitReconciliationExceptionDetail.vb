' Drives a detail dialog for one EBT benefit reconciliation exception: the view model wraps an
' EBTBenefitReconciliationExceptionHelperClass, shows its family, serial and use-date fields
' read-only, and lets the user pick an outcome from the configured outcome list and save it onto
' the exception record. At construction it also builds a list of FoodInstrumentDetailHelperClass
' rows from whichever food instrument or void source the exception has. Each row presents either a
' FoodInstrumentDetail or an EBTVoidDetail through the same category, subcategory, quantity and
' unit properties. PageIsDirty is shared by the outcome setter, the cancel path and the
' constructor, which clears it after loading.
Imports Tormevo.Model
Imports Tormevo.Framework
Public Class SearchEBTBenefitReconciliationExceptionDetail
    Inherits ViewModelBase
#Region "Private Fields"
    Private m_ShowPopup As Boolean
    Private m_OutComeErrors As List(Of Lookup.EBTBenefitReconciliationExceptionOutcome)
    Private m_FoodInstrumentDetailsList As List(Of FoodInstrumentDetailHelperClass)
    Private m_SelectedOutcome As Lookup.EBTBenefitReconciliationExceptionOutcome
    ''' <summary>
    ''' The exception bundle passed to the constructor; every read-only property below reads through
    ''' it on each access, and OnSave writes into its EBTBenefitReconciliationException.
    ''' </summary>
    Private m_ebtBenefitReconciliationExceptionhelperclass As EBTBenefitReconciliationExceptionHelperClass
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Setting this to False is how both save and cancel end the dialog; each change is announced
    ''' through RaisePropertyChanged.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            MyBase.RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Public ReadOnly Property FamilyID As String
        Get
            Return m_ebtBenefitReconciliationExceptionhelperclass.FamilyID
        End Get
    End Property
    Public ReadOnly Property ParentGuardianName As String
        Get
            Return m_ebtBenefitReconciliationExceptionhelperclass.ParentGurardianName
        End Get
    End Property
    Public ReadOnly Property SerialNumber As String
        Get
            Return m_ebtBenefitReconciliationExceptionhelperclass.SerialNumber
        End Get
    End Property
    ''' <summary>
    ''' FDTU and LDTU come from the benefit activity, not from the food instrument or void that
    ''' supplies the rows.
    ''' </summary>
    Public ReadOnly Property FDTU As DateTime
        Get
            Return m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FirstUseDate
        End Get
    End Property
    Public ReadOnly Property LDTU As DateTime
        Get
            Return m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.LastUseDate
        End Get
    End Property
    Public Property OutComeErrors As List(Of Lookup.EBTBenefitReconciliationExceptionOutcome)
        Get
            Return m_OutComeErrors
        End Get
        Set(ByVal value As List(Of Lookup.EBTBenefitReconciliationExceptionOutcome))
            m_OutComeErrors = value
        End Set
    End Property
    Public Property FoodInstrumentDetailsList As List(Of FoodInstrumentDetailHelperClass)
        Get
            Return m_FoodInstrumentDetailsList
        End Get
        Set(ByVal value As List(Of FoodInstrumentDetailHelperClass))
            m_FoodInstrumentDetailsList = value
        End Set
    End Property
    Public Property SelectedOutcome As Lookup.EBTBenefitReconciliationExceptionOutcome
        Get
            Return m_SelectedOutcome
        End Get
        Set(ByVal value As Lookup.EBTBenefitReconciliationExceptionOutcome)
            ' Any assignment, even of the same value, marks the page dirty, which is why the
            ' constructor clears the flag after preselecting a stored outcome.
            PageIsDirty = True
            m_SelectedOutcome = value
            MyBase.RaisePropertyChanged("SelectedOutcome")
        End Set
    End Property

#End Region

#Region "Commands"
    ''' <summary>
    ''' A new RelayCommand is created on each read of this property; every one of them calls OnSave.
    ''' </summary>
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    ''' <summary>
    ''' With no outcome selected nothing is written and the popup stays open. Otherwise the outcome
    ''' ID and current time are set on the exception record before Save, then a status message is
    ''' posted and the popup closed.
    ''' </summary>
    Private Sub OnSave(ByVal value As Object)
        If Me.SelectedOutcome IsNot Nothing Then
            With m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException
                .lkEBTBenefitReconciliationExceptionOutcomeID = SelectedOutcome.ID
                .OutcomeDateTime = Now
                .Save()
                PostStatusMessage(StringTable.EBT.InformationMessages.EBTReconciliationExceptionDetailsSucessfullySaved)
                Me.ShowPopup = False
            End With
        End If
    End Sub

    Public ReadOnly Property CancleCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    Private Sub OnCancel(ByVal value As Object)

        ' Only a dirty page asks for confirmation, and the answer arrives later in
        ' CancelConfirmation; a clean page closes at once.
        If PageIsDirty Then
            MyBase.ShowMessageBox(StringTable.GeneralCancelMessage, _
                                  "Cancel Confirmation", MessageBoxButton.OkCancel, _
                                  MessageBoxImage.Question, AddressOf CancelConfirmation, False)
        Else
            Me.ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' Ok runs the same path as the save command, so it saves and closes only when an outcome is
    ''' selected; Cancel takes no action, leaving the dialog open with the current choice intact.
    ''' </summary>
    Private Sub CancelConfirmation(ByVal e As MessageBoxButtonPressedEventArgs)
        Select Case e.Result
            Case MessageBoxResult.Ok
                Me.OnSave(Nothing)
            Case MessageBoxResult.Cancel
        End Select
    End Sub

#End Region

    Public Sub New(ByVal ebtBenefitReconciliationExceptionhelperclass As EBTBenefitReconciliationExceptionHelperClass)
        Me.m_ebtBenefitReconciliationExceptionhelperclass = ebtBenefitReconciliationExceptionhelperclass
        ' Outcome choices are copied from the configuration view model into a list so the stored
        ' outcome can be matched by ID below.
        Me.m_OutComeErrors = ConfigurationVM.EBTBenefitReconciliationExceptionOutcomes.ToList()
        If ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.lkEBTBenefitReconciliationExceptionOutcomeID.HasValue Then
            ' Single throws if the stored ID matches no configured outcome or more than one, so a
            ' stored ID must appear exactly once in the configuration list.
            Me.SelectedOutcome = Me.m_OutComeErrors.Where(Function(_OC) _OC.ID = ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.lkEBTBenefitReconciliationExceptionOutcomeID).Single
        End If

        'GetFoodInstrumenDetails.
        Me.m_FoodInstrumentDetailsList = New List(Of FoodInstrumentDetailHelperClass)
        ' Fallback dates for a food instrument that lacks them: today for first use and the
        ' current moment for issue; both are handed to every row and used by QuantityString.
        Dim firstUseDate As Date = Tormevo.Model.TormevoDate.Today
        Dim issued As Date = Tormevo.Model.TormevoDateTime.Now
        ' Sources are tried in order: the exception's own food instrument, then the benefit
        ' activity's food instrument, then the void transaction; only the first one present is
        ' used, and if none is present the row list stays empty.
        If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument IsNot Nothing) Then
            If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument.FirstUseDate.HasValue) Then
                firstUseDate = m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument.FirstUseDate.Value
            End If
            If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument.IssuedDate.HasValue) Then
                issued = m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument.IssuedDate.Value
            End If
            For Each foodinstrumentdetail As Tormevo.Model.FoodInstrumentDetail In m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.FoodInstrument.FoodInstrumentDetails
                Dim helperClass As New FoodInstrumentDetailHelperClass(foodinstrumentdetail, firstUseDate, issued)
                Me.m_FoodInstrumentDetailsList.Add(helperClass)
            Next
        ElseIf (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument IsNot Nothing) Then
            If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument.FirstUseDate.HasValue) Then
                firstUseDate = m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument.FirstUseDate.Value
            End If
            If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument.IssuedDate.HasValue) Then
                issued = m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument.IssuedDate.Value
            End If
            For Each foodinstrumentdetail As Tormevo.Model.FoodInstrumentDetail In m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitActivity.FoodInstrument.FoodInstrumentDetails
                Dim helperClass As New FoodInstrumentDetailHelperClass(foodinstrumentdetail, firstUseDate, issued)
                Me.m_FoodInstrumentDetailsList.Add(helperClass)
            Next
        ElseIf (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.EBTVoidTransaction IsNot Nothing) Then
            If (m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.EBTVoidTransaction.EBTVoid IsNot Nothing) Then
                For Each ebtvoiddetail As Tormevo.Model.EBTVoidDetail In m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.EBTVoidTransaction.EBTVoid.EBTVoidDetails
                    Dim helperClass As New FoodInstrumentDetailHelperClass(ebtvoiddetail, m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.EBTVoidTransaction.EBTVoid.FirstUseDate, m_ebtBenefitReconciliationExceptionhelperclass.EBTBenefitReconciliationException.EBTVoidTransaction.EBTVoid.PrintDate)
                    Me.m_FoodInstrumentDetailsList.Add(helperClass)
                Next
            End If
        End If

        ' Cleared last so that setting SelectedOutcome from the stored value above does not make
        ' Cancel ask for confirmation.
        PageIsDirty = False
    End Sub
End Class

''' <summary>
''' One display row for a food item, backed by exactly one of a FoodInstrumentDetail or an
''' EBTVoidDetail depending on which constructor built it; each property checks which field is set
''' and reads from that one.
''' </summary>
Public Class FoodInstrumentDetailHelperClass

#Region "Private Fields"

    Private m_FoodInstrumentdetail As Tormevo.Model.FoodInstrumentDetail
    Private m_EBTVoidDetail As Tormevo.Model.EBTVoidDetail
    Private m_FoodSubCategory As Tormevo.Model.FoodSubcategory
    Private m_FDTS As Date
    Private m_IssuedDate As Date

#End Region

#Region "Constructor"

    Public Sub New(ByVal foodInstrumentDetail As Tormevo.Model.FoodInstrumentDetail, ByVal FDTS As Date, ByVal IssuedDate As Date)
        Me.m_FoodInstrumentdetail = foodInstrumentDetail
        Me.m_FDTS = FDTS
        Me.m_IssuedDate = IssuedDate
    End Sub
    ''' <summary>
    ''' For void rows the dates are stored, but Quantity does not use them.
    ''' </summary>
    Public Sub New(ByVal EBTVoidDetail As Tormevo.Model.EBTVoidDetail, ByVal FdtsOfVoidAction As Date, ByVal IssuedDate As Date)
        Me.m_EBTVoidDetail = EBTVoidDetail
        Me.m_FDTS = FdtsOfVoidAction
        Me.m_IssuedDate = IssuedDate

    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property FoodCategoryName As String
        Get
            Return FoodSubcategory.FoodCategory.Description
        End Get
    End Property
    ''' <summary>
    ''' For an instrument detail the subcategory is reread from the detail on every call; for a void
    ''' detail it is looked up by FoodSubcategoryID once and cached in m_FoodSubCategory, so
    ''' FoodCategoryName, FoodSubCategoryName and UOM reuse that lookup.
    ''' </summary>
    Public ReadOnly Property FoodSubcategory() As Tormevo.Model.FoodSubcategory
        Get
            If (Me.m_FoodInstrumentdetail IsNot Nothing) Then
                m_FoodSubCategory = Me.m_FoodInstrumentdetail.FoodSubcategory
            Else
                If (m_FoodSubCategory Is Nothing) Then
                    m_FoodSubCategory = Tormevo.Model.FoodSubcategory.GetFoodSubcategory(Me.m_EBTVoidDetail.FoodSubcategoryID)
                End If
            End If
            Return m_FoodSubCategory
        End Get
    End Property
    Public ReadOnly Property FoodSubCategoryName As String
        Get
            Return FoodSubcategory.Description
        End Get
    End Property
    ''' <summary>
    ''' Instrument rows format quantity through QuantityString using the first-use and issued dates
    ''' given at construction; void rows show the raw Quantity value.
    ''' </summary>
    Public ReadOnly Property Quantity As String
        Get
            If (Me.m_FoodInstrumentdetail IsNot Nothing) Then
                Return Me.m_FoodInstrumentdetail.QuantityString(Me.m_FDTS, m_IssuedDate)
            Else
                Return Me.m_EBTVoidDetail.Quantity.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' Both branches reach the unit name of the row's subcategory; the instrument branch reads it
    ''' from the detail directly instead of through the cached property.
    ''' </summary>
    Public ReadOnly Property UOM As String
        Get
            If (Me.m_FoodInstrumentdetail IsNot Nothing) Then
                Return Me.m_FoodInstrumentdetail.FoodSubcategory.UnitOfMeasure.Name
            Else
                Return FoodSubcategory.UnitOfMeasure.Name
            End If

        End Get
    End Property

#End Region

End Class
