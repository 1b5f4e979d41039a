' Drives the price-review step for one UPC reached from the nutritional assessment. On
' construction it loads statewide price-survey figures and any existing authorization from the UPC
' model, copies the authorization dates into editable properties, and evaluates the price against
' a configured ratio to the category average. Approve validates the dates and saves an
' authorization that is not denied; Deny saves a denied one that ends today. Both return to UPC
' search after a successful save, while a failed save adds a "Saving" error and shows the error
' summary. Cancel publishes navigation back to the nutritional assessment, using the same view
' model it came from.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Resources
Imports Tormevo.Framework.Core.ObjectExtensions
Imports Tormevo.Utility
Imports Tormevo.Model

Public Class UpcPriceAssessmentVM
    Inherits ViewModelBase

    '****************************************************************************************************
    ' Members
    '****************************************************************************************************
    Private m_Upc As Upc
    ''' <summary>
    ''' Supplies the UPC being processed and the nutrition results shown beside the price results;
    ''' the constructor requires it.
    ''' </summary>
    Private m_NutritionalAssessmentVM As UpcNutritionalAssessmentVM
    Private m_IsPriceEvaluatedOK As Boolean?
    Private m_PriceEvaluationText As String
    ''' <summary>
    ''' These survey figures are passed to GetPriceSurveyData in InitializeProperties and are not
    ''' assigned anywhere else in this class.
    ''' </summary>
    Private m_NumPriceSurveysSubmitted As Integer
    Private m_NumPriceSurveysContainingUpcPrice As Integer
    Private m_StatewideAvgOfUPCPrice As Nullable(Of Decimal)
    Private m_StatewideAvgPerUnitOfUPCPrice As Nullable(Of Decimal)
    Private m_StatewideAvgPerUnitForAllOtherItemsInCategory As Nullable(Of Decimal)
    Private m_StatewideAvgPerUnitForAllOtherItemsInSubcategory As Nullable(Of Decimal)
    Private m_WholesalePrice As Nullable(Of Decimal)

    Private m_AuthorizationBeginDate As Date?           ' Allowed start date
    Private m_AuthorizationEndDate As Date?             ' Allowed end date
    ''' <summary>
    ''' Nothing when the UPC has no authorization yet; in that case Approve and Deny create a new
    ''' one.
    ''' </summary>
    Private m_Authorization As Model.UpcAuthorization   ' Holds the authorization (if it exists)

    Private m_AvailabilityPass As Boolean?
    Private m_PriceCompetitivenessPass As Boolean?

    Private m_IsDenyPopupOpen As Boolean                ' Denotes whether or not the popup is open.
    ''' <summary>
    ''' Held here for binding. OnPopupClosed reads its date, so it must be set before that runs.
    ''' </summary>
    Private m_UpcApprovalEndDatePromptVM As UpcApprovalEndDatePromptVM      ' View Model for the authorization end date pop up window
    Private m_NumberOfPriceSurveysWithUPC As Integer

    '****************************************************************************************************
    ' Properties
    '****************************************************************************************************
    Public ReadOnly Property UpcBeingProcessed() As UpcVM
        Get
            Return m_NutritionalAssessmentVM.UpcBeingProcessed
        End Get
    End Property
    Public ReadOnly Property PriceEvaluatedOKHasValue As Boolean
        Get
            Return m_IsPriceEvaluatedOK.HasValue
        End Get
    End Property

    Public ReadOnly Property IsPriceEvaluatedOK As Boolean?
        Get
            Return m_IsPriceEvaluatedOK
        End Get
    End Property
    Public ReadOnly Property PriceEvaluationText As String
        Get
            Return m_PriceEvaluationText
        End Get
    End Property
    Public ReadOnly Property IsNutritionEvaluatedOK As Boolean
        Get
            Return m_NutritionalAssessmentVM.IsNutritionEvaluatedOK
        End Get
    End Property

    Public ReadOnly Property NutritionalEvaluationText As String
        Get
            Return m_NutritionalAssessmentVM.NutritionalEvaluationText
        End Get
    End Property

    Public ReadOnly Property NumPriceSurveysSubmitted As Integer
        Get
            Return m_NumPriceSurveysSubmitted
        End Get
    End Property
    Public ReadOnly Property NumPriceSurveysContainingUpcPrice As Integer
        Get
            Return m_NumPriceSurveysContainingUpcPrice
        End Get
    End Property

    Public ReadOnly Property PercentPriceSurveysContainingUpcPrice As Nullable(Of Decimal)
        Get
            'The percent of price surveys with the UPC must be calculated based on NumPriceSurveyContainingUpcPrice
            'NOT on NumPriceSurveysSubmitted as this will give a 100% number as the number of these truly must 
            'match NumPriceSurveySubmitted at this point
            If NumPriceSurveysSubmitted > 0 Then
                ' Example: 7 of 9 surveys gives 0.7777…, which rounding up takes to 0.778. With no
                ' surveys submitted, the result is Nothing instead of a division by zero.
                Return Round((m_NumPriceSurveysContainingUpcPrice / CDec(NumPriceSurveysSubmitted)), 3, RoundingDirection.Up)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property StatewideAvgOfUPCPrice As Nullable(Of Decimal)
        Get
            Return m_StatewideAvgOfUPCPrice
        End Get
    End Property

    Public ReadOnly Property StatewideAvgPerUnitOfUPCPrice As Nullable(Of Decimal)
        Get
            Return m_StatewideAvgPerUnitOfUPCPrice
        End Get
    End Property

    Public ReadOnly Property StatewideAvgPerUnitForAllOtherItemsInCategory As Nullable(Of Decimal)
        Get
            Return m_StatewideAvgPerUnitForAllOtherItemsInCategory
        End Get
    End Property
    Public ReadOnly Property StatewideAvgPerUnitForAllOtherItemsInSubcategory As Nullable(Of Decimal)
        Get
            Return m_StatewideAvgPerUnitForAllOtherItemsInSubcategory
        End Get
    End Property
    Public ReadOnly Property PercentOfStatewideAvgPerUnitForUPCComparedToCategory As Nullable(Of Decimal)
        Get
            If m_StatewideAvgPerUnitForAllOtherItemsInCategory.HasValue AndAlso m_StatewideAvgPerUnitOfUPCPrice.HasValue AndAlso m_StatewideAvgPerUnitForAllOtherItemsInCategory > 0 Then
                ' A ratio, not a percentage: a UPC per-unit average of 0.21 against a category
                ' average of 0.19 gives 1.10526…, rounded up to 1.106. A missing average or a
                ' category average of zero gives Nothing.
                Return Round((m_StatewideAvgPerUnitOfUPCPrice / m_StatewideAvgPerUnitForAllOtherItemsInCategory).Value, 3, RoundingDirection.Up)
            Else
                Return Nothing
            End If
        End Get

    End Property
    Public ReadOnly Property WholesalePrice As Nullable(Of Decimal)
        Get
            Return m_WholesalePrice
        End Get
    End Property

    Public Property AuthorizationBeginDate As Date?
        Get
            Return m_AuthorizationBeginDate
        End Get
        Set(value As Date?)
            ' Any change, including setting or clearing the date, marks the page dirty.
            If Not Nullable.Equals(m_AuthorizationBeginDate, value) Then
                PageIsDirty = True
            End If
            m_AuthorizationBeginDate = value
            ' Validation runs on every set, even when the value is unchanged, which is what
            ' CheckPreSaveValidation relies on.
            Validate("AuthorizationBeginDate")
            ' IsAuthorizedAsOfToday is raised so that treeview errors get updated
            RaisePropertyChanged("AuthorizationBeginDate", "IsAuthorizedAsOfToday")
        End Set
    End Property

    Public Property AuthorizationEndDate As Date?
        Get
            Return m_AuthorizationEndDate
        End Get
        Set(value As Date?)
            If Not Nullable.Equals(m_AuthorizationEndDate, value) Then
                PageIsDirty = True
            End If
            m_AuthorizationEndDate = value
            Validate("AuthorizationEndDate")
            ' IsAuthorizedAsOfToday is raised so that treeview errors get updated
            RaisePropertyChanged("AuthorizationEndDate", "IsAuthorizedAsOfToday")
        End Set
    End Property
    Public ReadOnly Property IsAuthorizedAsOfToday As Boolean
        Get
            ' Without a begin date the UPC counts as not authorized, whatever the end date.
            If Not m_AuthorizationBeginDate.HasValue Then
                Return False
            Else
                If m_AuthorizationEndDate.HasValue Then
                    ' Both ends are inclusive: when begin and end both equal today's date, the
                    ' result is True.
                    Return (m_AuthorizationBeginDate.Value <= Model.TormevoDate.Today.Date AndAlso Model.TormevoDate.Today.Date <= m_AuthorizationEndDate.Value)
                Else
                    ' No end date means the authorization is open-ended from the begin date.
                    Return (m_AuthorizationBeginDate.Value <= Model.TormevoDate.Today.Date)
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property AvailabilityPass As Nullable(Of Boolean)
        Get
            Return m_AvailabilityPass
        End Get
    End Property

    Public ReadOnly Property AvailabilityPassHasValue As Boolean
        Get
            Return m_AvailabilityPass.HasValue
        End Get
    End Property

    Public ReadOnly Property PriceCompetitivenessPass As Nullable(Of Boolean)
        Get
            Return m_PriceCompetitivenessPass
        End Get
    End Property

    Public ReadOnly Property PriceCompetitivenessPassHasValue As Boolean
        Get
            Return m_PriceCompetitivenessPass.HasValue
        End Get
    End Property


    Public Property IsDenyPopupOpen() As Boolean
        Get
            Return m_IsDenyPopupOpen
        End Get
        Set(value As Boolean)
            m_IsDenyPopupOpen = value
            RaisePropertyChanged("IsDenyPopupOpen")
        End Set
    End Property

    Public Property UpcApprovalEndDatePromptVM() As UpcApprovalEndDatePromptVM
        Get
            Return m_UpcApprovalEndDatePromptVM
        End Get
        Set(value As UpcApprovalEndDatePromptVM)
            m_UpcApprovalEndDatePromptVM = value
            RaisePropertyChanged("UpcApprovalEndDatePromptVM")
        End Set
    End Property

    '**********************************************************************************************************************
    ' Constructor(s)
    '**********************************************************************************************************************
    Public Sub New(ByVal NutritionalAssessmentVM As UpcNutritionalAssessmentVM)
        If (NutritionalAssessmentVM Is Nothing) Then
            Throw New ArgumentNullException("NutritionalAssessmentVM")
        Else
            m_NutritionalAssessmentVM = NutritionalAssessmentVM
        End If

        InitializeProperties()
    End Sub

    '**********************************************************************************************************************
    ' Commands
    '**********************************************************************************************************************
    Public ReadOnly Property ApproveCommand As System.Windows.Input.ICommand
        Get
            ' A new command object is built on each read of these command properties.
            Return New RelayCommand(AddressOf Approve)
        End Get
    End Property
    Public ReadOnly Property DenyCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Deny)
        End Get
    End Property
    Public ReadOnly Property OnCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property
    '**********************************************************************************************************************
    ' Methods
    '**********************************************************************************************************************
    Private Sub InitializeProperties()
        ' The nutritional assessment view model must already hold a UPC being processed, or this
        ' dereferences Nothing.
        m_Upc = m_NutritionalAssessmentVM.UpcBeingProcessed.UpcModel
        m_Upc.GetPriceSurveyData(m_NumPriceSurveysSubmitted, m_NumPriceSurveysContainingUpcPrice, m_StatewideAvgOfUPCPrice, m_StatewideAvgPerUnitOfUPCPrice, m_StatewideAvgPerUnitForAllOtherItemsInCategory, m_StatewideAvgPerUnitForAllOtherItemsInSubcategory, m_WholesalePrice, m_NumberOfPriceSurveysWithUPC)

        m_Authorization = m_Upc.GetUpcAuthorization()

        If m_Authorization IsNot Nothing Then
            ' Assigning through the properties runs validation and marks the page dirty. Evaluate
            ' then clears the dirty flag, so freshly loaded dates do not count as edits.
            Me.AuthorizationBeginDate = m_Authorization.StartDate
            Me.AuthorizationEndDate = m_Authorization.EndDate
        End If
        ' Runs after the survey figures are loaded, because the evaluation reads them.
        Evaluate()

    End Sub

    ''' <summary>
    ''' The value is scaled by 10^precision, taken to the ceiling or floor, then scaled back. For
    ''' example, RoundUp(1.2341, 2) gives 123.41, then 124, then 1.24. The scaling is done in
    ''' Decimal, so an exact ratio such as 1.1 is not pushed up a unit by Double error.
    ''' </summary>
    Public Function RoundUp(ByVal value As Double, ByVal precision As Integer) As Double
        Return Round(value, precision, RoundingDirection.Up)
    End Function

    Public Function RoundDown(ByVal value As Double, ByVal precision As Integer) As Double
        Return Round(value, precision, RoundingDirection.Down)
    End Function

    Private Function Round(ByVal value As Double, ByVal precision As Integer, ByVal roundingDirection As RoundingDirection) As Double
        Dim rounder As RoundingFunction
        If roundingDirection = RoundingDirection.Up Then
            rounder = AddressOf Math.Ceiling
        Else
            rounder = AddressOf Math.Floor
        End If
        ' Example with precision 3 and rounding up: 0.77777 becomes 777.77, the ceiling is 778,
        ' and the result is 0.778. A negative precision scales by a fraction, so it rounds to
        ' tens, hundreds and so on.
        value = CDbl(CDec(value) * CDec(10 ^ precision))
        value = rounder(value)
        ' The division back is done in Double, so the result is the nearest Double to the rounded
        ' value.
        Return (value / (10 ^ precision))
    End Function

    Private Sub Evaluate()
        ' Below the configured survey count, the price result and text keep their initial empty
        ' values, so PriceEvaluatedOKHasValue reports False.
        If Me.NumPriceSurveysSubmitted < Model.SystemConfiguration.Current.NumberActiveVendorSurveyForAssessment Then
            ' Not enough price surveys to evaluate the price
        Else
            ' Evaluate price
            If Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.HasValue Then
                ' Only the equality test uses this two-place ratio; the below and above tests use
                ' the three-place value. If the threshold were 1.11, a ratio of 1.106 would round
                ' up to 1.11 and meet the guideline.
                Dim percentOfStatewideAvgPerUnitForUPCComparedToCategory As Double = RoundUp(Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.Value, 2)

                If percentOfStatewideAvgPerUnitForUPCComparedToCategory = Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory Then
                    m_IsPriceEvaluatedOK = True
                    m_PriceEvaluationText = "Price meets guideline."
                ElseIf Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.Value < Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory Then
                    m_IsPriceEvaluatedOK = True
                    ' The gap is formatted with "P1". A threshold of 1.10 and a ratio of 1.08 give
                    ' about "2.0 %", depending on culture.
                    m_PriceEvaluationText = "Price is below " & (Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory - Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.Value).ToString("P1") & " of the category average"
                ElseIf Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.Value > Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory Then
                    m_IsPriceEvaluatedOK = False
                    ' Example: with a threshold of 1.10 and a ratio of 1.125, the two-place value
                    ' is 1.13, which is not equal. The ratio is above by 0.025, shown as about 2.5
                    ' %.
                    m_PriceEvaluationText = "Price is above " & (Me.PercentOfStatewideAvgPerUnitForUPCComparedToCategory.Value - Model.SystemConfiguration.Current.StatewideAveragePerUPCComparedToCategory).ToString("P1") & " of the category average"
                End If
            Else
                ' With no ratio, from missing averages or a zero category average, the price
                ' result is unknown and the insufficient-data message is shown.
                m_IsPriceEvaluatedOK = Nothing
                m_PriceEvaluationText = StringTable.Upc.InformationMessages.InsufficientDataToEvaluate
            End If
        End If
        ' Page is not dirty
        Me.PageIsDirty = False
    End Sub
    ''' <summary>
    ''' Approve the price
    ''' </summary>
    Private Sub Approve(ByVal param As Object)
        ' Old errors, including an earlier "Saving" failure, are cleared before revalidating.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If Me.IsValid Then
            Me.IsValidationErrorSummaryVisible = False

            If m_Authorization Is Nothing Then
                m_Authorization = New Model.UpcAuthorization()
            End If
            m_Authorization.IsDenied = False
            ' Relies on the begin-date required rule having kept IsValid False while the date was
            ' empty.
            m_Authorization.StartDate = m_AuthorizationBeginDate.Value
            ' An end date of Nothing saves an open-ended authorization.
            m_Authorization.EndDate = m_AuthorizationEndDate
            ' On failure the page stays open, keeping the edits and the dirty flag.
            If Not m_Upc.AddOrUpdateAuthorization(m_Authorization) Then
                Me.AddValidationError("Saving", StringTable.Upc.ErrorMessages.UpcAuthorizationSaveError, MessageType.Erratum)
                Me.IsValidationErrorSummaryVisible = True
            Else
                PostStatusMessage(String.Format(StringTable.Upc.InformationMessages.UPCApproved, m_Upc.Code), StatusMessageTypeEnum.Informational)
                ' Page is not dirty
                Me.PageIsDirty = False
                GoBackToUpcSearch()
            End If
        Else
            Me.IsValidationErrorSummaryVisible = True
        End If

    End Sub
    Private Sub Deny(ByVal param As Object)

        ' Deny runs no date validation; the dates shown on screen are not used.
        ClearAllValidationErrors()
        Me.IsValidationErrorSummaryVisible = False
        If m_Authorization Is Nothing Then
            'Brand new authorization record
            m_Authorization = New Model.UpcAuthorization
            m_Authorization.IsDenied = True
            ' A new record both starts and ends today.
            m_Authorization.StartDate = TormevoDate.Today
            m_Authorization.EndDate = TormevoDate.Today
        Else
            'An existing authorization record is having an END date to make it expire.
            m_Authorization.EndDate = TormevoDate.Today
            ' An existing record keeps its start date and ends today.
            m_Authorization.IsDenied = True
        End If
        If m_Upc.AddOrUpdateAuthorization(m_Authorization) = False Then
            Me.AddValidationError("Saving", StringTable.Upc.ErrorMessages.UpcAuthorizationSaveError, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
        Else
            PostStatusMessage(String.Format(StringTable.Upc.InformationMessages.UPCDenied, m_Upc.Code), StatusMessageTypeEnum.Informational)
            ' Page is not dirty
            Me.PageIsDirty = False
            GoBackToUpcSearch()
        End If

    End Sub
    ''' <summary>
    ''' Returns the original nutritional assessment view model, so its state is kept rather than
    ''' rebuilt. Nothing is saved.
    ''' </summary>
    Private Sub Cancel(ByVal param As Object)
        'Go back to previous page
        DoNavigate("UpcNutritionalAssessment", m_NutritionalAssessmentVM)

    End Sub
    Private Sub OnPopupClosed()
        ClearValidationErrors("Saving")
        ' Needs m_Authorization, the prompt view model and a date in the prompt, or this throws.
        ' The prompt's OK path fires only when a date is present.
        m_Authorization.EndDate = m_UpcApprovalEndDatePromptVM.EndApprovalAsOfDate.Value

        If m_Upc.AddOrUpdateAuthorization(m_Authorization) = False Then
            Me.AddValidationError("Saving", StringTable.Upc.ErrorMessages.UpcAuthorizationSaveError, MessageType.Erratum)
            Me.IsValidationErrorSummaryVisible = True
        Else
            ' Page is not dirty
            Me.PageIsDirty = False
            ' The denied message is posted after the new end date has been saved.
            PostStatusMessage(String.Format(StringTable.Upc.InformationMessages.UPCDenied, Me.m_Upc.Code), StatusMessageTypeEnum.Informational)
            GoBackToUpcSearch()
        End If

    End Sub
    ''' <summary>
    ''' A fresh search view model is created on each return.
    ''' </summary>
    Private Sub GoBackToUpcSearch()
        'Go back to previous page
        DoNavigate("UpcSearch", New UpcSearchVM())
    End Sub


    Private Sub DoNavigate(destination As String, vmObj As Object)
        ' Publishes a navigation request on the shared event aggregator. vmObj must be a
        ' ViewModelBase, or the cast throws.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent)().Publish( _
                          New NavMgrNavigationPayload With {.View = destination, .ViewModel = CType(vmObj, ViewModelBase)})

    End Sub
    ''' <summary>
    ''' Perform validation
    ''' </summary>
    Private Sub Validate(ByVal propertyName As String)
        ' Clear all validation errors for this property name
        Me.ClearValidationErrors(propertyName)

        ' AuthorizationBeginDate validations

        If String.Equals(propertyName, "AuthorizationBeginDate") Then
            ' Date required
            If Not m_AuthorizationBeginDate.HasValue Then
                ' Only the named property's rule runs, so changing the begin date does not recheck
                ' an end-date error.
                Me.AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.AuthorizationBeginDateRequired, MessageType.Erratum)
            End If
        End If

        ' AuthorizationEndDate validations
        If String.Equals(propertyName, "AuthorizationEndDate") Then
            ' EndDate must be after BeginDate
            If (m_AuthorizationEndDate.HasValue AndAlso m_AuthorizationBeginDate.HasValue AndAlso m_AuthorizationEndDate <= m_AuthorizationBeginDate) Then
                ' Equal dates fail, because the end must be strictly later than the begin. If
                ' either date is missing, this rule is skipped.
                Me.AddValidationError(propertyName, StringTable.Upc.ValidationErrorMessages.AuthorizationEndsDateGreaterThanBegins, MessageType.Erratum)
            End If
        End If

        ' Both names are raised whichever one was validated, so bindings on either date refresh
        ' their error display.
        Me.RaisePropertyChanged("AuthorizationBeginDate", "AuthorizationEndDate")

    End Sub
    Public Overrides Sub CheckPreSaveValidation()

        ' For a UPC with no authorization the begin date was never set, so this adds the required
        ' error and Approve stops.
        If (Not HasBeenValidated("AuthorizationBeginDate")) Then
            Me.AuthorizationBeginDate = m_AuthorizationBeginDate
        End If

        If (Not HasBeenValidated("AuthorizationEndDate")) Then
            Me.AuthorizationEndDate = m_AuthorizationEndDate
        End If
    End Sub
    ''' <summary>
    ''' Chooses between ceiling and floor in Round.
    ''' </summary>
    Private Enum RoundingDirection
        Up
        Down
    End Enum
    ''' <summary>
    ''' Matches the Double overloads of Math.Ceiling and Math.Floor, which Round assigns to it with
    ''' AddressOf.
    ''' </summary>
    Private Delegate Function RoundingFunction(ByVal value As Double) As Double

End Class
