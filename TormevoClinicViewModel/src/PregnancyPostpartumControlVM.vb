Imports Tormevo.Model
Imports Tormevo.Framework.Text
Imports System.Windows.Input
Imports Tormevo.Framework.View
Imports Tormevo.Clinic.Security
Imports Tormevo.Framework.Configuration
Imports Tormevo.Framework.Logging
Imports System.Collections.ObjectModel
Imports Tormevo.Model.MetaData
Imports Tormevo.Model.EF.CRD.EFRepository
Imports Tormevo.Clinic.ViewModel.Lookup

Partial Public Class PregnancyPostpartumControlVM
    Inherits ViewModelBase

#Region "Data"

#Region "Database Model Objects"
    'Entity data model.
    Private m_Application As Application

    'Collection of MedicalHomes from the entity data model (femto).
    Private m_MedicalHomes As List(Of MedicalHome)

    'The Medical Home entity on the DB.
    Private m_SelectedMedicalHome As MedicalHome

    'The Family to which the Clinic is associated
    Private m_Family As Model.Family

    'The Woman this VM will represent.
    Private m_Woman As Woman

    'The Pregnancy Model object.
    Private m_PregnancyModel As Pregnancy

#End Region

#Region "View Based Objects"

    'Current Tab
    Private m_SelectedTab As Integer?

    'Collection of PregnancyOutcome in the form of ChildDetailVM per woman
    Private m_PregOutcomeVMs As ObservableCollection(Of PregOutcomeControlVM)

    Private m_BreastFeedingContacts As ObservableCollection(Of BreastFeedingContactVM)

    'Indicates whether or not we have added an extra contact row for the women registered
    Private m_AddExtraBFContactForWoman As Boolean

    'do we need to know a previous delivery date?
    Private m_PreviousMostRecentDeliveryDate As Date?

    'Pre-pregnancy height of a woman.
    Private m_PrePregnancyHeight As Length

    'WC & WL data list
    Private m_WomanAnthropometricHistoryList As List(Of WomanAnthropometricContactHistoryItem)

    'saved Weight at Delivery Women anthropometric contact from DB
    Private m_WeightAtDeliveryWomanAnthropometricContact As WomanAnthropometricContact

    'to save/udpate valid Weight at Delivery Women anthropometric contact
    Private m_UpdateWeightAtDeliveryWomanAnthropometricContact As Boolean

    'Message Box Service
    Private m_MessageBox As System.Windows.MessageBox

#End Region

#Region "Domain Properties"

    Private m_DeliveryDate As Date?

    'CigarettePrePregnancy can store three different numerical values: 1-10,11-20,21+
    'null is also allowed. However, x < 0 not allowed.
    Private m_CigarettePrePregnancy As Integer?

    'CigaretteLastTrimester can store three different numerical values: 1-10,11-20,21+
    'null is also allowed. However, x < 0 not allowed.
    Private m_CigaretteLastTrimester As Integer?

    'Is DoesWomanSmokes field of HEALTH_INFORMATION table.
    '0 --> Smoke status=Same, CigaretteLastTrimester = EMPTY, CigarettePrePregnancy > 0
    '0 --> Smoke status=Quit before this pregnancy, CigaretteLastTrimester = EMPTY, CigarettePrePregnancy > 0
    '0 --> Smoke status=Quit during this pregnancy, CigaretteLastTrimester = 0, CigarettePrePregnancy > 0
    '1 --> Smoke status=Decreased, CigaretteLastTrimester > 0 & < 20, CigarettePrePregnancy > 0
    '1 --> Smoke status=Increased, CigaretteLastTrimester > 0 & > 10, CigarettePrePregnancy > 0
    '1 --> Smoke status=Started After this pregnancy, CigaretteLastTrimester > 0 & > 0, CigarettePrePregnancy = EMPTY
    Private m_DoesWomanSmokes As Boolean?

    'is Nulleable.CigarettePostpartum can store three different numerical values: 1-10,11-20,21+
    'null is also allowed. However, x < 0 not allowed. 
    '1 -- > Smoke status = Same, Didn’t Smoke for last => trimester& & CigarettePostpartum>0
    '1 -- > Smoke status = Started, Didn’t smoke for last => trimester& & CigarettePostpartum>0
    Private m_CigarettePostpartum As Integer?

    'A value for DrinksPrePregnancy can range from 1-10, 11 -20 and 21+.
    'null is also allowed. However, x < 0 not allowed.
    Private m_DrinksPrePregnancy As Integer?

    'Drink amount for last trimester
    'CASE drinks LT = 0 THEN => quit drinking =1
    'CASE drinks LT = (>0)  AND  (‘Did you drink’ = No)  THEN drink status remains at ‘decreased’
    'CASE drinks LT = (>0) AND (‘Did you drink’ = Yes)  THEN drink status remains at ‘same’
    '=0 WHERE did you drink = No
    '=0 WHERE did you drink = yes
    'nullable
    Private m_DrinksLastTrimester As Integer?

    '--------- WIC - Gravida ----------
    Private m_Gravida As Integer?

    '------------- Para ----------
    Private m_Para As Integer?

    '--------- WIC - InfantFetusCount ----------
    Private m_InfantFetusCount As Integer?

    'Selected Health Condition due to diabets
    '(WHICH NON-DRAGGABLECAN BE DRAGGED TO  AND REMOVED FROM CurrentHealthConditionsDueToDiabetes)
    Private m_NutritionRelatedCondition As ObservableCollection(Of Object)

    'Pregnancy Induced Health Conditions. 
    'Note: Both this, and the health conditions under 
    '      CurrentHealthConditionsDueToDiabetes  belong to the 
    '      same data set.
    Private m_PregnancyInducedHealthConditions As ObservableCollection(Of Object)

    'Selected Pregnancy Induced Health Conditions from main screen
    Private m_SelectedPregnancyInducedCondition As ObservableCollection(Of Object)

    'Selected Nutrition Related from main screen (and not this dialog)
    Private m_SelectedNutritionRelatedCondition As ObservableCollection(Of Object)

    Private m_LaborMedications As ObservableCollection(Of Object)

    Private m_SelectedLaborMedications As ObservableCollection(Of Object)

    'Prepregnancy weight of a woman.
    Private m_PrePregnancyWeight As Weight

    Private m_WeightAtDelivery As Weight

#End Region

    Private m_HasCurrentNicotineUse As Boolean

    Private m_ThreadedCommentsVM As ThreadedComments

    Private m_UnLinkChildID As Integer

#End Region

#Region "Property Members"

    Public ReadOnly Property PregnancyModel As Pregnancy
        Get
            Return m_PregnancyModel
        End Get
    End Property

    Public Property SelectedTab As Integer?
        Get
            Return m_SelectedTab
        End Get
        Set(value As Integer?)
            m_SelectedTab = value
            RaisePropertyChanged("SelectedTab")
        End Set
    End Property

    Public Property PregOutcomeVMs As ObservableCollection(Of PregOutcomeControlVM)
        Get
            Return m_PregOutcomeVMs
        End Get
        Set(value As ObservableCollection(Of PregOutcomeControlVM))
            m_PregOutcomeVMs = value
            RaisePropertyChanged("PregOutcomeVMs")
        End Set
    End Property

    ''' <summary>
    ''' The cigarette getters search this same list, so a bound selection must come from it for
    ''' its key to round-trip.
    ''' </summary>
    Public ReadOnly Property AvailableSmokingAmounts As IList(Of DictionaryEntry)
        Get
            Return Pregnancy.AvailableSmokingAmounts
        End Get
    End Property

    ''' <summary>
    ''' The drink getters search this list to turn a stored key back into an entry.
    ''' </summary>
    Public ReadOnly Property AvailableDrinkingAmounts As IList(Of DictionaryEntry)
        Get
            Return Pregnancy.AvailableDrinkingAmounts
        End Get
    End Property

    Public Property BreastFeedingContacts As ObservableCollection(Of BreastFeedingContactVM)
        Get
            Return m_BreastFeedingContacts
        End Get
        Set(value As ObservableCollection(Of BreastFeedingContactVM))
            m_BreastFeedingContacts = value
            RaisePropertyChanged("BreastFeedingContacts")
        End Set
    End Property
    Public ReadOnly Property AvailableMedicalHomes As IList(Of MedicalHome)
        Get
            Return m_MedicalHomes
        End Get
    End Property

    Public Property MedicalHome As MedicalHome
        Get
            Return m_SelectedMedicalHome
        End Get
        Set(value As MedicalHome)
            ' Changing the medical home marks the page dirty but raises no property change.
            m_SelectedMedicalHome = value
            PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property IsFetusCountAndPregnancyOutcomesEnabled As Boolean
        Get
            ' This is enabled whenever a date is stored, including one that failed validation.
            If DeliveryDate() IsNot Nothing Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Property DeliveryDate As Date?
        Get
            Return m_DeliveryDate
        End Get
        Set(value As Date?)
            ClearValidationErrors("DeliveryDate")
            ' The model receives the new date before any check runs, so it holds the value
            ' even when a check below rejects it.
            m_PregnancyModel.DeliveryDate = value

            ' The first failing check wins, so at most one delivery-date error is added. A
            ' cleared date also clears every outcome row's errors, because the outcomes are
            ' disabled without a date. m_PregOutcomeVMs must be set before the date can be
            ' cleared.
            If Not value.HasValue Then
                m_DeliveryDate = value
                AddValidationError("DeliveryDate", "Delivery Date is a required field.", MessageType.Erratum)
                RaisePropertyChanged("IsFetusCountAndPregnancyOutcomesEnabled")
                For Each VM As PregOutcomeControlVM In m_PregOutcomeVMs
                    VM.ClearAllValidationErrors()
                    VM.RaisePropertyChanged()
                Next

            ElseIf Math.Abs(DateDiff(DateInterval.Month, value.Value.Date, TormevoDate.Today.Date)) > 13 Then
                ' DateDiff counts calendar-month boundaries, and Math.Abs makes the limit
                ' apply in both directions. For example, the last day of one month and the
                ' first day of the next count as one month. A date 14 boundaries before or
                ' after today fails here, so a date that far ahead gets this message rather
                ' than the future-date one.
                m_DeliveryDate = value
                AddValidationError("DeliveryDate", StringTable.Pregnancy.ValidationErrorMessages.PregnacyDateCannotBeThatPast, MessageType.Erratum)

            ElseIf value.Value.Date() > TormevoDate.Today.Date Then
                m_DeliveryDate = value
                AddValidationError("DeliveryDate", StringTable.PregnancyOutcome.ValidationErrorMessages.DateGreaterThanCurrentDate, MessageType.Erratum)

            ElseIf m_PreviousMostRecentDeliveryDate.HasValue AndAlso Date.Compare(value.Value.Date(), m_PreviousMostRecentDeliveryDate.Value.Date()) < 0 Then
                ' A delivery date earlier than the previous most recent delivery is rejected.
                ' The check is skipped when no previous delivery date is known.
                m_DeliveryDate = value
                AddValidationError("DeliveryDate", StringTable.Pregnancy.ValidationErrorMessages.NotMostRecentDeliveryDateHistory, MessageType.Erratum)

            Else
                ' Only a date that passes every check can post the status message and refresh
                ' the outcomes. Rejected dates are still stored but trigger neither.
                Dim isDifferentValue As Boolean = False

                ' In this branch value always has a value, so the date counts as changed when
                ' the old date was empty or differs. The comparison includes the time part.
                If Me.m_DeliveryDate.HasValue AndAlso value.HasValue AndAlso
                    Not Date.Equals(Me.m_DeliveryDate.Value, value.Value) Then
                    isDifferentValue = True
                ElseIf Not Me.m_DeliveryDate.HasValue AndAlso value.HasValue OrElse Me.m_DeliveryDate.HasValue AndAlso Not value.HasValue Then
                    isDifferentValue = True
                End If

                m_DeliveryDate = value
                If isDifferentValue Then
                    PostStatusMessage(StringTable.Pregnancy.InformationMessages.AutoDYAD)
                    RefreshPregnancyOutcomes()
                End If
            End If

            RaisePropertyChanged("DeliveryDate")
            RaisePropertyChanged("IsFetusCountAndPregnancyOutcomesEnabled")

            ' The page is marked dirty for every assignment, including a rejected or unchanged
            ' date.
            PageIsDirty = True
        End Set
    End Property

    Public Property CigarettePrePregnancy As DictionaryEntry?
        Get
            If Not m_CigarettePrePregnancy.HasValue Then Return Nothing

            ' Only the key is stored, so the getter maps it back to the entry in the shared
            ' amount list. If no entry has that key, FirstOrDefault yields an empty
            ' DictionaryEntry, not Nothing.
            Return Pregnancy.AvailableSmokingAmounts.Where(Function(_Item) CInt(_Item.Key) = m_CigarettePrePregnancy).FirstOrDefault()
        End Get
        Set(value As DictionaryEntry?)
            If value.HasValue Then
                m_CigarettePrePregnancy = CInt(value.Value.Key)
            Else
                m_CigarettePrePregnancy = Nothing
            End If
            ' The flag follows the stored last-trimester amount, as the smoking-status rules
            ' above describe. A null amount makes the comparison Nothing, which If treats as False.
            If m_CigaretteLastTrimester > 0 Then
                DoesWomanSmokes = True
            Else
                DoesWomanSmokes = False
            End If

            PageIsDirty = True
        End Set
    End Property

    Public Property CigaretteLastTrimester As DictionaryEntry?
        Get
            If Not m_CigaretteLastTrimester.HasValue Then Return Nothing

            Return Pregnancy.AvailableSmokingAmounts.Where(Function(_Item) CInt(_Item.Key) = m_CigaretteLastTrimester).FirstOrDefault()
        End Get
        Set(value As DictionaryEntry?)
            If value.HasValue Then
                m_CigaretteLastTrimester = CInt(value.Value.Key)
            Else
                m_CigaretteLastTrimester = Nothing
            End If

            ' The pre-pregnancy and last-trimester setters both derive DoesWomanSmokes from
            ' the stored last-trimester amount, so their edit order does not matter. The
            ' postpartum setter still overwrites it from its own value.
            If m_CigaretteLastTrimester > 0 Then
                DoesWomanSmokes = True
            Else
                DoesWomanSmokes = False
            End If

            PageIsDirty = True
        End Set
    End Property

    Public Property DoesWomanSmokes As Boolean?
        Get
            Return m_DoesWomanSmokes
        End Get
        Set(value As Boolean?)
            ' This is the only one of the smoking properties that raises a change
            ' notification. The cigarette setters reach the view through it.
            m_DoesWomanSmokes = value

            RaisePropertyChanged("DoesWomanSmokes")
            PageIsDirty = True
        End Set

    End Property

    Public ReadOnly Property HasSmokerInHouse As Boolean?
        Get
            ' This returns Nothing when the family has no assessment contact.
            If Family.FamilyAssessmentContact IsNot Nothing Then
                Return m_Family.FamilyAssessmentContact.HasSmokerInHouse
            End If
        End Get
    End Property


    Public Property HasCurrentNicotineUse As Boolean
        Get
            Return m_HasCurrentNicotineUse
        End Get
        Set(value As Boolean)
            m_HasCurrentNicotineUse = value
            RaisePropertyChanged("HasCurrentNicotineUse")
        End Set
    End Property

    Public Property CigarettePostpartum As DictionaryEntry?
        Get
            If Not m_CigarettePostpartum.HasValue Then Return Nothing

            Return Pregnancy.AvailableSmokingAmounts.Where(Function(_Item) CInt(_Item.Key) = m_CigarettePostpartum).FirstOrDefault()
        End Get
        Set(value As DictionaryEntry?)
            If value.HasValue Then
                m_CigarettePostpartum = CInt(value.Value.Key)
            Else
                m_CigarettePostpartum = Nothing
            End If
            ' Setting the postpartum amount also overwrites DoesWomanSmokes and replaces
            ' whatever the pregnancy amounts set.
            If m_CigarettePostpartum > 0 Then
                DoesWomanSmokes = True
            Else
                DoesWomanSmokes = False
            End If

            PageIsDirty = True
        End Set
    End Property

    Public ReadOnly Property SmokingTitle As String
        Get
            Return StringTable.HealthInformation.InformationalMessages.SmokingTitle
        End Get
    End Property

    Public ReadOnly Property SmokingQuestion As String
        Get
            Return StringTable.FamilyAssessmentContactContent.QuestionText.Smoking
        End Get
    End Property

    Public ReadOnly Property SmokingQuestionPostpartum As String
        Get
            Return StringTable.HealthInformation.InformationalMessages.SmokingQuestionPostpartum
        End Get
    End Property


    Public Property DrinksPrePregnancy As DictionaryEntry?
        Get
            If Not m_DrinksPrePregnancy.HasValue Then Return Nothing

            Return Pregnancy.AvailableDrinkingAmounts.Where(Function(_Item) CInt(_Item.Key) = m_DrinksPrePregnancy).FirstOrDefault()
        End Get
        Set(value As DictionaryEntry?)
            ' Only the integer key is kept, and a null entry clears the amount. Drink amounts
            ' never affect DoesWomanSmokes.
            If value.HasValue Then
                m_DrinksPrePregnancy = CInt(value.Value.Key)
            Else
                m_DrinksPrePregnancy = Nothing
            End If
            PageIsDirty = True
        End Set
    End Property

    Public Property DrinksLastTrimester As DictionaryEntry?
        Get
            If Not m_DrinksLastTrimester.HasValue Then Return Nothing

            Return Pregnancy.AvailableDrinkingAmounts.Where(Function(_Item) CInt(_Item.Key) = m_DrinksLastTrimester).FirstOrDefault()
        End Get
        Set(value As DictionaryEntry?)
            If value.HasValue Then
                m_DrinksLastTrimester = CInt(value.Value.Key)
            Else
                m_DrinksLastTrimester = Nothing
            End If
            PageIsDirty = True
        End Set
    End Property

    Public Property Gravida As Integer?
        Get
            Return m_Gravida
        End Get
        Set(value As Integer?)
            ' Both errors are cleared because the gravida/para rule spans both fields. A stale
            ' error on Para would otherwise remain after Gravida is corrected.
            ClearValidationErrors("Gravida")
            ClearValidationErrors("Para")
            m_Gravida = value
            ' A null Gravida skips the cross-field check; only Para's element check is rebuilt.
            If value IsNot Nothing Then
                If Para IsNot Nothing Then
                    ' Gravida below Para flags both fields. For example, Gravida 2 with Para 3
                    ' is an error, while Gravida 3 with Para 2 or Gravida 2 with Para 2
                    ' passes.
                    If value < Para.Value Then
                        AddValidationError("Gravida", StringTable.Pregnancy.ValidationErrorMessages.GravidaPara, MessageType.Erratum)
                        AddValidationError("Para", StringTable.Pregnancy.ValidationErrorMessages.ParaGravida, MessageType.Erratum)
                    End If
                    ' The per-field element checks run only when the cross-field check found
                    ' no error, so each field shows at most one kind of message.
                    If Not HasError("Para") Then ParaWICElementValidation()
                End If
                If Not HasError("Gravida") Then GravidaWICElementValidation()
            ElseIf Para IsNot Nothing Then
                ParaWICElementValidation()
            End If
            ' Both names are raised so the view refreshes the error display of the field that
            ' was not edited.
            RaisePropertyChanged("Gravida", "Para")
            PageIsDirty = True


        End Set
    End Property

    ''' <summary>
    ''' Checks Gravida against its configured range (WICElement.Gravida): outside the absolute range is
    ''' an error, outside the normal range a warning, each with its bounds.
    ''' </summary>
    Private Sub GravidaWICElementValidation()
        WICElementRangeCheck("Gravida", WICElement.Gravida, Gravida, StringTable.Pregnancy.ValidationErrorMessages.GravidaOutOfrange_Impossible, StringTable.Pregnancy.ValidationErrorMessages.GravidaOutOfrange_Implausable)
    End Sub

    ''' <summary>Checks Para against its configured range (WICElement.Para), as Gravida is checked.</summary>
    Private Sub ParaWICElementValidation()
        WICElementRangeCheck("Para", WICElement.Para, Para, StringTable.Pregnancy.ValidationErrorMessages.ParaOutOfrange_Impossible, StringTable.Pregnancy.ValidationErrorMessages.ParaOutOfrange_Implausable)
    End Sub

    Private Sub WICElementRangeCheck(PropertyName As String, Element As WICElement, Value As Integer?, ImpossibleMessage As String, ImplausibleMessage As String)
        If Not Value.HasValue Then Return
        Dim validation = WICElementRangeValidation.Validate(Element, Value.Value)
        Select Case validation.Result
            Case WICElementValidationResult.IllegalBelowRange, WICElementValidationResult.IllegalAboveRange
                AddValidationError(PropertyName, String.Format(ImpossibleMessage, validation.AbsoluteMinValue, validation.AbsoluteMaxValue), MessageType.Erratum)
            Case WICElementValidationResult.BelowRange, WICElementValidationResult.AboveRange
                AddValidationError(PropertyName, String.Format(ImplausibleMessage, validation.MinValue, validation.MaxValue), MessageType.Warning)
        End Select
    End Sub

    Public Property Para As Integer?
        Get
            Return m_Para
        End Get
        Set(value As Integer?)
            ' This mirrors the Gravida setter. Both fields' errors are cleared and rebuilt
            ' because either edit can make or break the rule.
            ClearValidationErrors("Gravida")
            ClearValidationErrors("Para")
            m_Para = value
            ' A null Para skips every check and leaves both fields without errors.
            If value IsNot Nothing Then
                If Gravida IsNot Nothing Then
                    If Gravida.Value < value Then
                        AddValidationError("Para", StringTable.Pregnancy.ValidationErrorMessages.ParaGravida, MessageType.Erratum)
                        AddValidationError("Gravida", StringTable.Pregnancy.ValidationErrorMessages.GravidaPara, MessageType.Erratum)
                    End If
                    If Not HasError("Gravida") Then GravidaWICElementValidation()
                End If
                If Not HasError("Para") Then ParaWICElementValidation()
            End If
            ' Both names are raised so the view refreshes the error display of the field that
            ' was not edited.
            RaisePropertyChanged("Gravida", "Para")
            PageIsDirty = True
        End Set
    End Property

#End Region
End Class
