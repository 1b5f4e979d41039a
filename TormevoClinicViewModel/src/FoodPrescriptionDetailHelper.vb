' Wraps one food prescription detail line for the clinic screens. It converts quantities between
' the stored form and the displayed form, and it works out the maximum allowed quantity and the
' list of subcategories the user can pick from. It also carries the substitution flags that drive
' the CVV/IFV buttons. The two public constructors set the shared prescription fields first and
' then call the matching Initialize overload. Property setters write through to the wrapped
' FoodPrescriptionDetail and then raise PropertyChanged, FoodPrescriptionDetailChanged,
' OnMilkSubstitution or published EventService events. Many getters ask
' FoodPrescriptionHelper.FindHelper for the owning prescription's helper, so that helper must
' already exist for this prescription.
Imports System.Linq.Expressions
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports System.ComponentModel
Public Class FoodPrescriptionDetailHelper
    Inherits ViewModelBase
    Implements ICloneable
#Region "Construction events"
    ''' <summary>
    ''' Builds a helper for a newly prescribed food. The prescription is stored before Initialize
    ''' runs because later getters look up its helper, and reading PrescriptionDate here means a
    ''' Nothing prescription fails at once.
    ''' </summary>
    Sub New(ByVal Food As Food, ByVal IndividualID As Integer, ByVal MedicallyPrescribedSubcatIDs As List(Of Integer), ByVal prescription As FoodPrescription)
        m_IndividualID = IndividualID
        m_MedicallyPrescribedSubcatIDs = MedicallyPrescribedSubcatIDs
        m_FoodPrescription = prescription
        m_FoodPrescriptionDate = prescription.PrescriptionDate
        Initialize(Food)
    End Sub
    ''' <summary>
    ''' Wraps a detail that already exists. m_FoodPrescription must be set before Initialize,
    ''' because Initialize may set CVVeditEnabled and walk the prescription helper's details, and
    ''' both read FoodPrescription.
    ''' </summary>
    Sub New(ByVal FoodPrescriptionDetail As FoodPrescriptionDetail, ByVal FoodPrescription As FoodPrescription, ByVal IndividualID As Integer, ByVal MedicallyPrescribedSubcatIDs As List(Of Integer))
        m_IndividualID = IndividualID
        m_MedicallyPrescribedSubcatIDs = MedicallyPrescribedSubcatIDs
        m_FoodPrescription = FoodPrescription
        m_FoodPrescriptionDate = FoodPrescription.PrescriptionDate
        Initialize(FoodPrescriptionDetail, FoodPrescription)
    End Sub
    ''' <summary>
    ''' Used only by Clone, which fills the fields itself.
    ''' </summary>
    Private Sub New()
    End Sub
#End Region
#Region "Members"
    ''' <summary>
    ''' Subcategory IDs passed to the classification lookup when FoodSubCategories builds its
    ''' filtered list.
    ''' </summary>
    Public m_MedicallyPrescribedSubcatIDs As List(Of Integer)
    ''' <summary>
    ''' Cached subcategory list; Nothing means FoodSubCategories rebuilds it on the next read.
    ''' </summary>
    Protected Friend m_FoodSubCategories As IList(Of FoodSubcategory)
    Private m_FoodPrescriptionDetail As FoodPrescriptionDetail
    ''' <summary>
    ''' In the same units as the stored Quantity; for fruit-and-vegetable cash value items that is
    ''' hundredths, as MaximumQuantityDisplayValue divides by 100.
    ''' </summary>
    Private m_MaximumQuantity As Decimal
    Private m_MedicalDocumentationQuantity As Nullable(Of Decimal)
    Private m_FoodCategory As String
    Private m_UseMedicalDocumentationQty As Boolean
    ''' <summary>
    ''' Zero means no classification filter, both in FoodSubCategories and in
    ''' UpdateMaximumQuantities.
    ''' </summary>
    Private m_FoodClassificationID As Integer
    Private m_Food As Food
    Private m_IndividualID As Integer
    Private m_FoodPrescriptionDate As Date
    Private m_FoodPrescription As FoodPrescription
    ''' <summary>
    ''' Defaults to True, so the CVV button depends only on the prescription helper until a caller
    ''' turns it off.
    ''' </summary>
    Private m_CVVbuttonEnabled As Boolean = True
    Private m_CVVeditEnabled As Boolean = True

    'Milk substitution 
    Public Event OnMilkSubstitution()
    'For food prescription detail changed
    Public Event FoodPrescriptionDetailChanged()
    'For Formula substitution.
    Private m_IsFormulaInRx As Boolean = False 'To identify the prescription is substituted with in item
    ''' <summary>
    ''' Nothing means the category lookup in IsWomanAndChildCvvItem has not yet produced a cached
    ''' answer.
    ''' </summary>
    Private m_IsWomanAndChildCvvItem As Boolean? = Nothing
    Private m_IsSubstituted As Boolean = False 'if prescription is not substituted and its a substitution button
    Private m_IsSecondarySubstitutionItem As Boolean = False
    Public Property IsInfantIfvItem As Boolean = False
    Public Property IsJuiceSubCvvItem As Boolean = False
    Public Property ShowDollarConversion As Boolean = False
    Public Property IsPrimarySubstitutionItem As Boolean = False
#End Region

#Region "Properties"

    Public ReadOnly Property Food As Food
        Get
            Return m_Food
        End Get
    End Property
    ''' <summary>
    ''' Gets the food prescription for the detail item.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property FoodPrescription As FoodPrescription
        Get
            Return m_FoodPrescription
        End Get
    End Property

    ''' <summary>
    ''' Picks the tooltip by checking the infant flag first and the woman-and-child flag second,
    ''' then the item's primary, secondary or substituted state. For example, an infant primary item
    ''' that is substituted and has a stored quantity of 0 gets the "Reverse" text. A quantity of 5
    ''' gets the full-substitution text instead.
    ''' </summary>
    Public ReadOnly Property CvvIfvToolTipText As String
        Get
            If IsInfantIfvItem Then
                If IsPrimarySubstitutionItem Then
                    If Not IsSubstituted Then
                        Return "Allows substitution of CVB for half the maximum quantity of IFV"
                    Else
                        ' Reads the raw stored quantity, so for a cash value item 0 still means
                        ' zero.
                        If m_FoodPrescriptionDetail.Quantity = 0 Then
                            Return "Reverse the substitution of CVB for half the maximum quantity of IFV"
                        Else
                            Return "Allows for the full substitution of CVB for IFV"
                        End If
                    End If
                ElseIf IsSecondarySubstitutionItem Then
                    Return "CVB has been substituted for half the maximum quantity of IFV"
                Else
                    Return "IFV - CVB substitution"
                End If
            ElseIf IsWomanAndChildCvvItem Then
                If IsPrimarySubstitutionItem Then
                    If Not IsSubstituted Then
                        Return "Allows substitution of IFV for the maximum quantity of CVB"
                    Else
                        Return "Reverse the substitution of IFV for the maximum quantity of CVB"
                    End If
                ElseIf IsSecondarySubstitutionItem Then
                    Return "IFV has been substituted for the maximum quantity of CVB"
                Else
                    Return "CVB - IFV substitution"
                End If
            Else
                Return "Substitution button"
            End If
        End Get
    End Property


    ''' <summary>
    ''' Computed lazily from the category code (12, 19 or 21 give True) and then cached. When no
    ''' category is found it returns False without caching, so the data service is asked again on
    ''' the next read.
    ''' </summary>
    Public Property IsWomanAndChildCvvItem As Boolean
        Get
            If Not m_IsWomanAndChildCvvItem.HasValue Then
                Dim Cat As FoodCategory
                ' Uses m_Food when present and otherwise the detail's subcategory, so at least one
                ' of them must be set.
                Cat = DataServicesFactory.GetFoodDataService().GetFoodCategory(If(m_Food IsNot Nothing, m_Food.FoodCategoryID, FoodPrescriptionDetail.FoodSubcategory.FoodCategoryID))
                If Cat Is Nothing Then Return False
                If (Cat.CategoryCode = "19" Or Cat.CategoryCode = "12") Or Cat.CategoryCode = "21" Then
                    m_IsWomanAndChildCvvItem = True
                Else
                    m_IsWomanAndChildCvvItem = False
                End If
            End If
            Return m_IsWomanAndChildCvvItem.Value
        End Get
        Set(ByVal value As Boolean)
            ' Overrides the cached value; once set, the category lookup is skipped.
            m_IsWomanAndChildCvvItem = value
        End Set
    End Property
    Public Property IsFormulaInRx As Boolean
        Get
            Return Me.m_IsFormulaInRx
        End Get
        Set(value As Boolean)
            Me.m_IsFormulaInRx = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every read, including a data-service call. The category-based test is ANDed
    ''' with CVVbuttonEnabled, which already requires CvvIfvAvailable, and with the prescription
    ''' helper's HasEnabled.
    ''' </summary>
    Public ReadOnly Property EligibleCvvItem As Boolean
        Get
            ' substituted Items i.e., Milk, Infant cereal for CVVItem
            Dim Cat As FoodCategory
            Cat = DataServicesFactory.GetFoodDataService().GetFoodCategory(If(m_Food IsNot Nothing, m_Food.FoodCategoryID, Me.FoodSubcategory.FoodCategoryID))
            Dim _eligibleCvvItem As Boolean
            If Cat Is Nothing Then
                _eligibleCvvItem = False
            Else
                ' And binds tighter than OrElse here. Codes 12 and 19 qualify with either the cash
                ' or the baby-food flag. Code 54 qualifies only with the cash flag.
                _eligibleCvvItem = (Me.FoodSubcategory.CanSubstituteForCash And (Cat.CategoryCode = "12" Or Cat.CategoryCode = "19") OrElse Me.FoodSubcategory.CanSubstituteForBabyFood And (Cat.CategoryCode = "12" Or Cat.CategoryCode = "19")) _
               OrElse (Me.FoodSubcategory.CanSubstituteForCash And (Cat.CategoryCode = "54" Or Cat.CategoryCode = "19"))
            End If
            Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
            Return _eligibleCvvItem AndAlso CVVbuttonEnabled AndAlso RxHelper.HasEnabled
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the detail's alternate funding source ID directly; Nothing means no source
    ''' is chosen.
    ''' </summary>
    Public Property FormulaFundingSourceID As Nullable(Of Integer)
        Get
            Return m_FoodPrescriptionDetail.ctAlternateFundingSouceID
        End Get
        Set(value As Nullable(Of Integer))
            m_FoodPrescriptionDetail.ctAlternateFundingSouceID = value
        End Set
    End Property

    ''' <summary>
    ''' Resolves the stored ID against Configuration.Current.AlternateFundingSources and returns
    ''' Nothing when there is no detail, no ID or no matching source. Setting Nothing clears the ID.
    ''' </summary>
    Public Property FormulaFundingSource As AlternateFundingSource
        Get
            If m_FoodPrescriptionDetail IsNot Nothing Then
                If m_FoodPrescriptionDetail.ctAlternateFundingSouceID.HasValue Then
                    Return (From _Value As AlternateFundingSource In Configuration.Current.AlternateFundingSources Where _Value.ID = m_FoodPrescriptionDetail.ctAlternateFundingSouceID).FirstOrDefault
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
        Set(value As AlternateFundingSource)
            If value IsNot Nothing Then
                m_FoodPrescriptionDetail.ctAlternateFundingSouceID = New Nullable(Of Integer)(value.ID)
            Else
                m_FoodPrescriptionDetail.ctAlternateFundingSouceID = New Nullable(Of Integer)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives the chosen source's name. For a formula item with no chosen source, it falls back to
    ''' the configured source whose ID is 1, and Single throws unless exactly one such source
    ''' exists. Non-formula items give an empty string.
    ''' </summary>
    Public ReadOnly Property FundingSource As String
        Get
            If FormulaFundingSource IsNot Nothing Then
                Return FormulaFundingSource.Name
            Else
                If Me.FoodSubcategory.IsFormula() Then
                    Return (From _Source In Configuration.Current.AlternateFundingSources Where _Source.ID = 1).Single.Name
                Else
                    Return String.Empty
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property FoodCategory As String
        Get
            Return m_FoodCategory
        End Get
    End Property

    ''' <summary>
    ''' True only when the prescription offers CVV/IFV, a Food is loaded, its subcategory passes one
    ''' of the three category tests, MaximumQuantity is above zero and this item is not the
    ''' secondary side of a substitution.
    ''' </summary>
    Public ReadOnly Property ShowSubstituteCVV As Boolean
        Get
            Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
            If Not RxHelper.CvvIfvAvailable Then Return False

            If m_Food Is Nothing Then Return False
            Dim Cat As FoodCategory = DataServicesFactory.GetFoodDataService().GetFoodCategory(m_Food.GetFoodSubcategory.FoodCategoryID)
            ' Code 19 additionally requires IsFormulaInRx, while codes 12 and 54 need only the
            ' cash flag. The category here comes from m_Food's subcategory rather than the
            ' detail's.
            Dim canSubstitute As Boolean = ((m_Food.GetFoodSubcategory.CanSubstituteForCash And Cat.CategoryCode = "12") OrElse (m_Food.GetFoodSubcategory.CanSubstituteForBabyFood And Me.IsFormulaInRx And Cat.CategoryCode = "19") OrElse (m_Food.GetFoodSubcategory.CanSubstituteForCash And Cat.CategoryCode = "54")) AndAlso MaximumQuantity > 0
            Return canSubstitute And Not IsSecondarySubstitutionItem
        End Get
    End Property

    Public ReadOnly Property FoodCategoryIsFormula As Boolean
        Get
            Return Me.FoodSubcategory.IsFormula
        End Get
    End Property

    Public ReadOnly Property UnitOfMeasure As String
        Get
            Return m_FoodPrescriptionDetail.FoodSubcategory.UnitOfMeasure.Name
        End Get
    End Property

    ''' <summary>
    ''' Changing the subcategory is the main entry point for edits from the grid. The setter ignores
    ''' Nothing and a value with the same ID, so reselecting the current item raises no events.
    ''' </summary>
    Public Property FoodSubcategory As FoodSubcategory
        Get
            Return m_FoodPrescriptionDetail.FoodSubcategory
        End Get
        Set(ByVal value As FoodSubcategory)
            If value IsNot Nothing AndAlso (m_FoodPrescriptionDetail.FoodSubcategory Is Nothing OrElse value.ID <> m_FoodPrescriptionDetail.FoodSubcategory.ID) Then
                ClearValidationErrors("FoodSubcategory")
                ' Kept so the formula event can report what was replaced.
                Dim OldValue As FoodSubcategory = m_FoodPrescriptionDetail.FoodSubcategory
                m_FoodPrescriptionDetail.FoodSubcategory = value
                ' Must run before the events below, so listeners read the new maximum quantity and
                ' medical documentation quantity.
                UpdateMaximumQuantities()
                'Raising event from here, if the item is eligible for milk substitution.
                If FoodPrescription.CanSubstituteForMilk(FoodSubcategory) Or FoodPrescription.CanSubstituteForEggs(FoodSubcategory) Or FoodPrescription.CanSubstituteForCash(FoodSubcategory) Then
                    RaiseEvent OnMilkSubstitution()
                End If

                If (value.IsFormula) Then
                    ' The tuple carries the new subcategory, the stored quantity, the old
                    ' subcategory, the individual and False to mark a subcategory change; the
                    ' Quantity setter sends True and no old value.
                    EventService.GetEvent(Of FormulaUpdateEvent).Publish(New Tuple(Of FoodSubcategory, Decimal, FoodSubcategory, Integer, Boolean)(m_FoodPrescriptionDetail.FoodSubcategory, m_FoodPrescriptionDetail.Quantity, OldValue, m_IndividualID, False))
                End If

                RaiseEvent FoodPrescriptionDetailChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies the same cash-value scaling as the Quantity setter but skips validation and every
    ''' event except PropertyChanged, for callers that only need to push a value.
    ''' </summary>
    Public Sub setQuantity(ByVal val As Decimal)
        ' Cash value items are stored in hundredths. For example, 12.50 is stored as 1250.
        ' Convert.ToInt32 rounds halves to even, so 12.345 becomes 1234.
        m_FoodPrescriptionDetail.Quantity = If(m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue, Convert.ToInt32(val * 100), val)
        Me.RaisePropertyChanged("Quantity")
    End Sub

    ''' <summary>
    ''' The getter reverses the scaling, so a stored 1250 reads back as 12.5 for a cash value item.
    ''' Other items pass through unchanged.
    ''' </summary>
    Public Property Quantity As Decimal
        Get
            Return If(m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue, m_FoodPrescriptionDetail.Quantity / 100, m_FoodPrescriptionDetail.Quantity)
        End Get
        Set(ByVal value As Decimal)
            ClearValidationErrors("Quantity")
            ' A rejected value is not stored. PropertyChanged is still raised so the bound control
            ' re-reads the previous quantity and shows the error.
            If value > 99999.99D Then
                AddValidationError("Quantity", String.Format(StringTable.Food.FoodPrescription.ValidationErrorMessages.QuantityLessThanForPrescriptionDetail, FoodSubcategory.FoodCategory.Description), MessageType.Erratum)
                RaisePropertyChanged("Quantity")
            Else
                ' The stored value is written first because every check and event below reads
                ' m_FoodPrescriptionDetail.Quantity, not the incoming value.
                m_FoodPrescriptionDetail.Quantity = If(m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue, Convert.ToInt32(value * 100), value)

                'Raising event from here, if the item is eligible for milk substitution.
                If FoodPrescription.CanSubstituteForMilk(FoodSubcategory) Or FoodPrescription.CanSubstituteForEggs(FoodSubcategory) Or FoodPrescription.CanSubstituteForCash(FoodSubcategory) Then
                    RaiseEvent OnMilkSubstitution()
                End If

                If (FoodSubcategory.IsFormula) Then
                    ' Nothing for the old subcategory and True mark this as a quantity-only
                    ' change.
                    EventService.GetEvent(Of FormulaUpdateEvent).Publish(New Tuple(Of FoodSubcategory, Decimal, FoodSubcategory, Integer, Boolean)(FoodSubcategory, m_FoodPrescriptionDetail.Quantity, Nothing, m_IndividualID, True))
                End If
                ' When the maximum has a fractional part, choosing its ceiling counts as selecting
                ' the half quantity, except for milk. For example, with a maximum of 3.5 a stored
                ' quantity of 4 sets the flag, and the check below then skips the over-maximum
                ' error. This setter never clears the flag, and the test uses MaximumQuantity
                ' while the check below uses MaximumAllowed.
                If ((m_MaximumQuantity - Math.Floor(m_MaximumQuantity) <> 0) And (m_FoodPrescriptionDetail.Quantity = Math.Ceiling(m_MaximumQuantity))) Then
                    If (Not m_FoodPrescriptionDetail.FoodSubcategory.IsMilk) Then
                        m_FoodPrescriptionDetail.IsHalfQuantitySelected = True
                    End If
                End If
                'validation for Half quantity selected check
                If ((Not m_FoodPrescriptionDetail.IsHalfQuantitySelected) And m_FoodPrescriptionDetail.Quantity > MaximumAllowed) Then
                    ' Reached only when the half-quantity flag is off and the stored quantity is
                    ' above MaximumAllowed; the value has already been kept, so the error sits
                    ' alongside it.
                    AddValidationError("Quantity", String.Format(StringTable.Food.FoodPrescription.ValidationErrorMessages.QuantityMustBeLessThanMaxQuantity, FoodSubcategory.FoodCategory.Description), MessageType.Erratum)
                End If
                ' Published with no payload after every accepted change so other parts of the form
                ' can revalidate.
                EventService.GetEvent(Of PrescribeFoodValidation).Publish(Nothing)

                'Raise event to update infant formula of 6-11 month age on Quantity changed.
                If FoodSubcategory.IsFormula Then
                    EventService.GetEvent(Of FoodPrescription6to11MonthUpdateEvent).Publish(Nothing)
                End If
                ' Raised last, so bindings and FoodPrescriptionDetailChanged handlers see the
                ' final quantity, flags and errors.
                RaisePropertyChanged("Quantity")
                RaiseEvent FoodPrescriptionDetailChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter combines the local flag with the prescription helper's CvvIfvAvailable. The
    ''' setter notifies the two properties derived from the button state, and only when the local
    ''' flag actually changes.
    ''' </summary>
    Public Property CVVbuttonEnabled As Boolean
        Get
            Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
            Return m_CVVbuttonEnabled AndAlso RxHelper.CvvIfvAvailable
        End Get
        Set(ByVal value As Boolean)
            If m_CVVbuttonEnabled = value Then Return
            m_CVVbuttonEnabled = value
            Me.RaisePropertyChanged("EligibleCvvItem")
            Me.RaisePropertyChanged("ShowSubstituteCVV")
        End Set
    End Property
    ''' <summary>
    ''' The getter combines the local flag with the helper's HasEnabled. The setter raises
    ''' HasEnabled because that property reads this one.
    ''' </summary>
    Public Property CVVeditEnabled As Boolean
        Get
            Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
            Return m_CVVeditEnabled AndAlso RxHelper.HasEnabled
        End Get
        Set(ByVal value As Boolean)
            If m_CVVeditEnabled = value Then Return
            m_CVVeditEnabled = value
            Me.RaisePropertyChanged("HasEnabled")
            Me.RaisePropertyChanged("ShowSubstituteCVV")
        End Set
    End Property

    ''' <summary>
    ''' Returns False as soon as editing is locked. Otherwise it follows the prescription helper.
    ''' </summary>
    Public ReadOnly Property HasEnabled As Boolean
        Get
            If Not CVVeditEnabled Then Return False
            Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
            Return RxHelper.HasEnabled
        End Get
    End Property


    ''' <summary>
    ''' The setter also notifies the display value and MaximumAllowed, since both are derived from
    ''' this field.
    ''' </summary>
    Public Property MaximumQuantity As Decimal
        Get
            Return m_MaximumQuantity
        End Get
        Set(ByVal value As Decimal)
            m_MaximumQuantity = value
            Me.RaisePropertyChanged("MaximumQuantity", "MaximumQuantityDisplayValue", "MaximumAllowed")
        End Set
    End Property

    Public ReadOnly Property MaximumQuantityDisplayValue As String
        Get
            ' For a cash value item, MaximumAllowed is in hundredths and is divided by 100 and
            ' prefixed with a dollar sign. For example, 900 is passed as 9. The True/False
            ' argument tells ConvertToString which form it is formatting.
            Return If(m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue, "$" + Model.FoodSubcategory.ConvertToString(True, MaximumAllowed / 100), Model.FoodSubcategory.ConvertToString(False, MaximumAllowed))
        End Get
    End Property

    ''' <summary>
    ''' Only PropertyChanged is raised. MaximumAllowed changes only while
    ''' UseMedicalDocumentationQuantity is on.
    ''' </summary>
    Public Property MedicalDocumentationQuantity As Nullable(Of Decimal)
        Get
            Return m_MedicalDocumentationQuantity
        End Get
        Set(ByVal value As Nullable(Of Decimal))
            m_MedicalDocumentationQuantity = value
            Me.RaisePropertyChanged("MaximumQuantityDisplayValue", "MaximumAllowed")
        End Set
    End Property
    ''' <summary>
    ''' Switching the flag changes MaximumAllowed, so FoodPrescriptionDetailChanged is raised too.
    ''' Setting it to its current value does nothing.
    ''' </summary>
    Public Property UseMedicalDocumentationQuantity As Boolean
        Get
            Return m_UseMedicalDocumentationQty
        End Get
        Set(ByVal value As Boolean)
            If m_UseMedicalDocumentationQty = value Then
                Return
            End If
            m_UseMedicalDocumentationQty = value
            Me.RaisePropertyChanged("MaximumQuantityDisplayValue", "MaximumAllowed")

            ' Maximum quantity redefined.
            RaiseEvent FoodPrescriptionDetailChanged()
        End Set
    End Property
    ''' <summary>
    ''' Gets the quantity for the detail item that is allowed.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property MaximumAllowed As Decimal
        Get
            ' The medical documentation quantity wins only when the flag is on and a value exists.
            ' For example, with a maximum of 8 and documentation of 6 the result is 6 when the
            ' flag is on, and 8 when the flag is off or the documentation is Nothing.
            If UseMedicalDocumentationQuantity AndAlso MedicalDocumentationQuantity.HasValue Then
                Return MedicalDocumentationQuantity.Value
            Else
                Return MaximumQuantity
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds the cached list on the first read and returns a fresh copy sorted by Description on
    ''' each read. Changes made to the returned list therefore do not reach the cache.
    ''' </summary>
    Public Property FoodSubCategories As IList(Of FoodSubcategory)
        Get
            If m_FoodSubCategories Is Nothing Then
                ' With a classification, the list keeps only the active subcategories of the
                ' current category whose converted ID appears in the classification's prescribable
                ' list. Without one, every subcategory active on the prescription date is offered.
                If (m_FoodClassificationID <> 0) Then
                    m_FoodSubCategories = New List(Of FoodSubcategory)
                    ' Both lookups read FoodSubcategory, so the detail must already have a
                    ' subcategory when the cache is built.
                    Dim MedicallyPrescribedSubCatList As List(Of FoodSubcategory) = Food.GetPrescribableFoodSubcategoriesByFoodClassificationAndFoodCategory(m_FoodClassificationID, FoodSubcategory.FoodCategoryID, m_MedicallyPrescribedSubcatIDs)
                    Dim WhollyprescriptableSubCats As IList(Of FoodSubcategory) = FoodSubcategory.FoodCategory.GetActiveFoodSubcategories(m_FoodPrescriptionDate)

                    For Each _SubCat As FoodSubcategory In WhollyprescriptableSubCats
                        ' Active subcategory IDs are mapped with ConvertFoodSubcategoryIDBack
                        ' before comparison, because the prescribable list is matched on the
                        ' converted ID.
                        Dim SubCatID As Integer = FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(_SubCat.ID)
                        If ((From _f As FoodSubcategory In MedicallyPrescribedSubCatList Select _f.ID).Contains(SubCatID)) Then
                            m_FoodSubCategories.Add(_SubCat)
                        End If
                    Next
                Else
                    m_FoodSubCategories = (FoodSubcategory.FoodCategory.GetActiveFoodSubcategories(m_FoodPrescriptionDate))
                End If
            End If
            Dim Result As IList(Of FoodSubcategory)
            Result = (From o As FoodSubcategory In m_FoodSubCategories _
                    Order By o.Description).ToList
            Return Result
        End Get
        Set(ByVal value As IList(Of FoodSubcategory))
            ' Replaces the cache outright. Passing Nothing makes the next read rebuild it from the
            ' classification.
            m_FoodSubCategories = value
            Me.RaisePropertyChanged("FoodSubCategories")
        End Set
    End Property

    Public Property FoodPrescriptionDetail As FoodPrescriptionDetail
        Get
            Return m_FoodPrescriptionDetail
        End Get
        Set(ByVal value As FoodPrescriptionDetail)
            m_FoodPrescriptionDetail = value
        End Set
    End Property
    ''' <summary>
    ''' The tooltip depends on this flag, so it is notified on change; no PropertyChanged is raised
    ''' for IsSubstituted itself.
    ''' </summary>
    Public Property IsSubstituted As Boolean
        Get
            Return m_IsSubstituted
        End Get
        Set(value As Boolean)
            If m_IsSubstituted = value Then Return
            m_IsSubstituted = value
            RaisePropertyChanged("CvvIfvToolTipText")
        End Set
    End Property
    Public Property IsSecondarySubstitutionItem As Boolean
        Get
            Return m_IsSecondarySubstitutionItem
        End Get
        Set(value As Boolean)
            If m_IsSecondarySubstitutionItem = value Then Return
            m_IsSecondarySubstitutionItem = value
            Me.RaisePropertyChanged("IsSecondarySubstitutionItem")
        End Set
    End Property
    Private Sub OnFoodPrescriptionDetailChanged()
        RaiseEvent FoodPrescriptionDetailChanged()
    End Sub
    ''' <summary>
    ''' Compares the detail's FoodSubcategoryID with the IDs in FoodSubCategories, which may build
    ''' the cache first. SingleOrDefault throws if the list holds the same ID twice.
    ''' </summary>
    Private Sub ValidateFoodSubcategoryInAllowedFoodSubcategories()
        ' When the food classification is updated, the list of applicable subcantegories
        ' is updated.  Typically, the previously selected subcategory, if any, will no
        ' longer be in the property.  This checks for that condition and clears the 
        ' previously selected sub category is appropriate.

        If Not m_FoodPrescriptionDetail.FoodSubcategory Is Nothing _
         AndAlso FoodSubCategories.SingleOrDefault(Function(_Item) _Item.ID = m_FoodPrescriptionDetail.FoodSubcategoryID) Is Nothing Then
            m_FoodPrescriptionDetail.FoodSubcategory = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Sets the Maximum Quantity for the set for newly prescribed 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialize(ByVal Food As Food)
        ' Creates a fresh detail from the food's subcategory and initial quantity. Limits are read
        ' from the Food object and the medical documentation flag starts off.
        m_Food = Food

        m_FoodPrescriptionDetail = New FoodPrescriptionDetail With
            {
                .FoodSubcategory = Food.GetFoodSubcategory,
                .Quantity = Food.InitialQuantity
            }

        m_FoodCategory = Me.m_FoodPrescriptionDetail.FoodSubcategory.FoodCategory.Description

        ' Goes through the property so the maximum-related bindings are notified; the medical
        ' documentation fields below are set directly, without events.
        MaximumQuantity = Food.MaximumQuantity


        m_MedicalDocumentationQuantity = Food.MedicalDocumentationQuantity
        m_UseMedicalDocumentationQty = False
        m_FoodClassificationID = Food.FoodClassificationID
        ' MaximumAllowed equals MaximumQuantity here because the medical documentation flag is
        ' off. For example, a maximum of 2.5 starts the item with the half-quantity flag on unless
        ' it is milk.
        m_FoodPrescriptionDetail.IsHalfQuantitySelected = MaximumAllowed - Math.Floor(MaximumAllowed) <> 0 And Not m_FoodPrescriptionDetail.FoodSubcategory.IsMilk

        ' Cash value items show the dollar conversion; otherwise the flag keeps its default of
        ' False.
        If Me.m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue Then
            Me.ShowDollarConversion = True
        End If
    End Sub


    ''' <summary>
    ''' Initializes for existing prescribed food items
    ''' </summary>
    ''' <param name="FoodPrescriptionDetail"></param>
    ''' <remarks></remarks>
    Private Sub Initialize(ByVal FoodPrescriptionDetail As FoodPrescriptionDetail, ByVal FoodPrescription As FoodPrescription)
        ' Reuses the saved detail object, so edits through this helper change it in place.
        m_FoodPrescriptionDetail = FoodPrescriptionDetail
        m_FoodCategory = Me.m_FoodPrescriptionDetail.FoodSubcategory.FoodCategory.Description

        ' Without a classification, both limits default to 100 and the classification field is
        ' zeroed, so later subcategory changes keep these limits.
        If FoodPrescription.FoodClassificationID = Nothing Then
            MaximumQuantity = 100
            m_MedicalDocumentationQuantity = 100
            m_FoodClassificationID = 0
        Else
            m_FoodClassificationID = FoodPrescription.FoodClassificationID
            ' The detail's subcategory ID is converted back before the lookup, matching how
            ' FoodSubCategories compares IDs.
            m_Food = Food.GetFoodByFoodClassificationAndFoodSubcategory(FoodPrescription.FoodClassificationID, FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(m_FoodPrescriptionDetail.FoodSubcategoryID))

            If (m_Food IsNot Nothing) Then
                MaximumQuantity = m_Food.MaximumQuantity
                m_MedicalDocumentationQuantity = m_Food.MedicalDocumentationQuantity
                ' The age in months at the prescription date decides which substitution rules
                ' apply below.
                Dim PrescriptionAge As New FoodPrescriptionAge(FoodPrescription.Individual.DateOfBirth, FoodPrescription.PrescriptionDate)
                ' The first block covers ages from the configured minimum through 11 months. It
                ' needs code 12 with the cash flag, or code 19.
                If ((m_Food.GetFoodSubcategory.CanSubstituteForCash And m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "12") OrElse m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "19") AndAlso PrescriptionAge.AgeInMonths >= SystemConfiguration.Current.MinAgeInMonthsForIFVtoCVVInfantSubstitution And PrescriptionAge.AgeInMonths <= 11 Then
                    ' A saved code 19 subcategory 001 line marks a substitution that has already
                    ' been made. Its saved quantity becomes the food's maximum, the line is locked
                    ' as secondary, and each helper already in the prescription that is flagged as
                    ' primary is marked substituted and locked. Primary helpers created after this
                    ' one are not updated by this loop.
                    If m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "19" AndAlso m_Food.GetFoodSubcategory.SubcategoryCode = "001" Then
                        ' This writes to the Food object returned by the lookup, and
                        ' MaximumQuantity below is set from that changed value.
                        m_Food.MaximumQuantity = FoodPrescriptionDetail.Quantity
                        Me.IsSecondarySubstitutionItem = True
                        Me.CVVeditEnabled = False
                        Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
                        For Each detail As FoodPrescriptionDetailHelper In RxHelper.FoodPrescriptionDetails
                            If detail.IsPrimarySubstitutionItem Then
                                detail.IsSubstituted = True
                                detail.CVVeditEnabled = False
                            End If
                        Next
                    End If
                    ' Within this age range, code 12 is the item that offers the substitution.
                    If m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "12" Then
                        Me.IsPrimarySubstitutionItem = True
                    End If
                    ' Re-read after the possible change above, so a secondary line's maximum
                    ' becomes its saved quantity.
                    MaximumQuantity = m_Food.MaximumQuantity
                    m_MedicalDocumentationQuantity = m_Food.MedicalDocumentationQuantity
                End If
                ' Above 11 months the roles swap. A saved code 12 subcategory 000 line becomes the
                ' secondary item, with the same locking of existing primary helpers, and code 19
                ' becomes the primary item.
                If m_Food.GetFoodSubcategory.CanSubstituteForBabyFood AndAlso PrescriptionAge.AgeInMonths > 11 Then
                    If m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "12" AndAlso m_Food.GetFoodSubcategory.SubcategoryCode = "000" Then
                        m_Food.MaximumQuantity = FoodPrescriptionDetail.Quantity
                        MaximumQuantity = m_Food.MaximumQuantity
                        Me.IsSecondarySubstitutionItem = True
                        Me.CVVeditEnabled = False
                        Dim RxHelper As FoodPrescriptionHelper = FoodPrescriptionHelper.FindHelper(FoodPrescription)
                        For Each detail As FoodPrescriptionDetailHelper In RxHelper.FoodPrescriptionDetails
                            If detail.IsPrimarySubstitutionItem Then
                                detail.IsSubstituted = True
                                detail.CVVeditEnabled = False
                            End If
                        Next

                    End If
                    If m_Food.GetFoodSubcategory.FoodCategory.CategoryCode.Trim = "19" Then
                        Me.IsPrimarySubstitutionItem = True
                    End If
                End If
            Else
                ' The classification has no food for this subcategory, so the same default of 100
                ' is used for both limits.
                MaximumQuantity = 100
                m_MedicalDocumentationQuantity = 100
            End If


        End If


        ' Same dollar-conversion rule as the new-food path.
        If Me.m_FoodPrescriptionDetail.FoodSubcategory.IsFruitAndVegetablesCashValue Then
            Me.ShowDollarConversion = True
        End If
    End Sub


    ''' <summary>
    ''' Raises the changed event.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateMaximumQuantities()
        ' m_FoodClassificationID is an Integer, so this skips the lookup when it is 0 and the
        ' current limits stay unchanged.
        If m_FoodClassificationID <> Nothing Then
            ' Re-resolves the food for the new subcategory, which also replaces m_Food that
            ' ShowSubstituteCVV and the category lookups read.
            m_Food = Food.GetFoodByFoodClassificationAndFoodSubcategory(m_FoodClassificationID, FoodPrescriptionDetail.ConvertFoodSubcategoryIDBack(m_FoodPrescriptionDetail.FoodSubcategory.ID))

            If (m_Food IsNot Nothing) Then
                MaximumQuantity = m_Food.MaximumQuantity
                m_MedicalDocumentationQuantity = m_Food.MedicalDocumentationQuantity
            Else
                ' No food exists for this classification and subcategory pair, so both limits fall
                ' back to 100.
                MaximumQuantity = 100
                m_MedicalDocumentationQuantity = 100
            End If

        End If



        ' Raised even when the limits were not recalculated, so MaximumAllowed bindings always
        ' refresh after a subcategory change.
        RaisePropertyChanged("MaximumAllowed")

    End Sub
    ''' <summary>
    ''' Updates the view model item from the selected dgvPrescribedFoods row when FocusGiven event is initiated. 
    ''' </summary>
    ''' <param name="FoodSubCategory"></param>
    ''' <remarks></remarks>
    Public Sub UpdateFoodSubCategory(ByVal FoodSubCategory As FoodSubcategory)
        ' Writes straight to the detail: no validation, no limit recalculation and no events,
        ' unlike the FoodSubcategory setter.
        m_FoodPrescriptionDetail.FoodSubcategory = FoodSubCategory
    End Sub

    ''' <summary>
    ''' Stores the value as given, without the cash-value scaling. Callers must pass the stored
    ''' form, for example 1250 rather than 12.50.
    ''' </summary>
    Public Sub UpdateQuantity(ByVal Quantity As Decimal)
        m_FoodPrescriptionDetail.Quantity = Quantity
    End Sub

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim Result As New FoodPrescriptionDetailHelper
        ' The copy shares the same detail object rather than a new one, so quantity or subcategory
        ' changes through either helper show in both.
        Result.m_FoodPrescriptionDetail = m_FoodPrescriptionDetail
        Result.m_MaximumQuantity = m_MaximumQuantity
        Result.m_MedicalDocumentationQuantity = m_MedicalDocumentationQuantity
        Result.m_FoodCategory = m_FoodCategory
        Result.m_UseMedicalDocumentationQty = m_UseMedicalDocumentationQty
        ' Goes through the setter, which writes the same ID back into the shared detail.
        Result.FormulaFundingSource = Me.FormulaFundingSource
        Result.ShowDollarConversion = Me.ShowDollarConversion
        Result.m_FoodPrescriptionDate = Me.m_FoodPrescriptionDate
        Result.m_FoodPrescription = Me.m_FoodPrescription
        Return Result
    End Function

#End Region

#Region "Methods"

    ''' <summary>
    ''' Updates the maximum quantity for the item when the classification has been changed, also this will update the distinct subcategory for this classification
    ''' </summary>
    ''' <param name="FoodClassificationID"></param>
    ''' <remarks></remarks>
    Public Sub UpdateOnFoodClassificationChange(ByVal FoodClassificationID As Integer, ByVal NewFoodSubcategories As List(Of FoodSubcategory))
        ' The classification is stored before the list is replaced, so a later rebuild after
        ' FoodSubCategories is set to Nothing filters by the new classification.
        m_FoodClassificationID = FoodClassificationID
        FoodSubCategories = NewFoodSubcategories
    End Sub

#End Region


    ''' <summary>
    ''' Runs the subcategory check and the formula setup check before saving; each clears its own
    ''' earlier errors first.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        Me.Validate("FoodSubcategory")
        Me.Validate("ReconstitutedFluidOunces")
    End Sub

    Private Function Validate(ByVal PropertyName As String) As Boolean
        Me.ClearValidationErrors(PropertyName)
        Dim IsValid As Boolean = True

        Select Case PropertyName
            Case "FoodSubcategory"
                ' Fails when no subcategory is chosen, or when the chosen one is missing from a
                ' non-empty list. An empty list accepts any chosen subcategory.
                If Me.FoodSubcategory Is Nothing OrElse (Me.FoodSubCategories.Where(Function(_Item) _Item.ID = Me.FoodSubcategory.ID).FirstOrDefault Is Nothing AndAlso FoodSubCategories IsNot Nothing AndAlso FoodSubCategories.Count > 0) Then
                    Me.AddValidationError(PropertyName, String.Format(StringTable.Food.FoodPrescription.ValidationErrorMessages.FoodSubcategoryRequired, FoodCategory), MessageType.Erratum)
                    IsValid = False
                End If

            Case "ReconstitutedFluidOunces"
                ' Only formula items are checked. Their reconstituted fluid ounces for the
                ' prescription date, evaluated at the current time, must be above zero.
                If Me.FoodSubcategory IsNot Nothing AndAlso Me.FoodSubcategory.IsFormula AndAlso FoodSubcategory.ReconstitutedFluidOunces(m_FoodPrescriptionDate, TormevoDateTime.Now) <= 0 Then
                    Me.AddValidationError(PropertyName, String.Format(StringTable.Food.FoodPrescription.ValidationErrorMessages.InCorrectFormulaSetup, FoodSubcategory.Description), MessageType.Erratum)
                    IsValid = False
                End If

        End Select

        ' True when the named check added no error. A property name not listed above always
        ' returns True after clearing its errors.
        Return IsValid
    End Function

End Class
