' Prepares the pregnancy/postpartum page state from an application: it links the pregnancy's
' outcomes to the woman's family, copies the pregnancy into m_PregnancyModel, and builds paired
' "offered" and "chosen" collections for health conditions and labor medications. When no delivery
' date is stored, one is derived from the newest unlinked birth infant in the family, and the
' infant/fetus count from births within four days of it. One PregOutcomeControlVM row is built per
' outcome, sharing one list of linkable children. CollectionChanged handlers then write each
' change in the chosen collections back to m_PregnancyModel and mark the page dirty.
Imports PdfSharp.Fonts
Imports Tormevo.Model
Imports System.Transactions
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Collections.ObjectModel

Partial Public Class PregnancyPostpartumControlVM
    Inherits ViewModelBase


#Region "Methods"
    ''' <summary>
    ''' The steps run in a fixed order: the model copy, then InitializeLocals, then the lookups,
    ''' then the delivery date, outcome rows and weight, and the change handlers last.
    ''' </summary>
    Private Sub Initialize(ByVal CurrentApplicantion As Tormevo.Model.Application)

        m_Application = CurrentApplicantion
        m_Woman = m_Application.Individual
        m_Family = m_Woman.Family

        ' Outcomes are connected on the application's own pregnancy, before its values are copied
        ' into m_PregnancyModel below.
        With m_Application

            '-------------------------------------------------------------------------------------
            'use PregnancyOutcome.ConnectWoman() to connect existing pregnancy outcomes to
            'a woman & family (find existing children in family or create missing child records)
            '-------------------------------------------------------------------------------------
            Model.PregnancyOutcome.ConnectWoman(.Pregnancy, m_Family, m_Woman)

        End With


        ' The handlers and rows further down read and write m_PregnancyModel, not
        ' m_Application.Pregnancy.
        m_Application.Pregnancy.CopyValues(m_PregnancyModel)
        ' Status ID 1 clears the status object on the pregnancy and on each outcome; the outcome
        ' list is null-checked here because InitializeLocals, which replaces a missing list, has
        ' not run yet.
        If m_PregnancyModel.OnlineApplicantStatusID = 1 Then

            m_PregnancyModel.OnlineApplicantStatus = Nothing

            'support MultipleInfants joined to pregnancy in MU2+ flow, if PO's exist in query flow they need to be handled the same as the pregnancy itself previously was in the MU1 flow
            If m_PregnancyModel.PregnancyOutcomes IsNot Nothing AndAlso m_PregnancyModel.PregnancyOutcomes.Count <> 0 Then

                'set all OnlineApplicantStatus values to Nothing so the user gets asked whether or not to create the infant DYAD again
                m_PregnancyModel.PregnancyOutcomes.ForEach(Sub(PO)
                                                               PO.OnlineApplicantStatus = Nothing
                                                           End Sub)

            End If

        End If

        ' Must come before the lookups below, which call Select and Count on the model's lists and
        ' would fail on Nothing.
        InitializeLocals()


        Dim WicCategoryLookup As WicCategory = m_Woman.WicCategory
        ' The list fetched with 2 feeds the nutrition related collections, and the list fetched
        ' with 1 feeds the pregnancy induced ones.
        Dim PostpartumHealthConditions = Configuration.Current.GetCleanCopyOfHealthConditions(2, WicCategoryLookup)
        Dim pregnancyHealthConditions = Configuration.Current.GetCleanCopyOfHealthConditions(1, WicCategoryLookup)

        Dim MedicalHealthConditionIDs As List(Of Integer) = m_PregnancyModel.WomanMedicalHealthConditions.Select(Function(x) x.HealthCondition.ID).ToList
        ' A condition is chosen when its ID is in the model; Except then removes those same
        ' objects, so each condition appears in exactly one of the two collections. Example: list
        ' IDs 3, 5, 8 and model IDs 5 give chosen 5 and offered 3, 8.
        Dim NutritionRelatedConditions = PostpartumHealthConditions.Where(Function(x) MedicalHealthConditionIDs.Contains(x.ID)).ToList
        Dim NutritionRelatedConditionOptions = PostpartumHealthConditions.Except(NutritionRelatedConditions).ToList

        NutritionRelatedConditions.ForEach(Sub(x)
                                               ' SingleOrDefault allows at most one stored entry
                                               ' per condition ID; with none, the thread ID stays
                                               ' at its default.
                                               x.CommentThreadID = m_PregnancyModel.WomanMedicalHealthConditions.Where(Function(y) y.HealthCondition.ID = x.ID).Select(Function(z) z.CommentThreadID).SingleOrDefault
                                           End Sub)

        ' The chosen and offered lists are wrapped in view models, so the UI holds wrappers rather
        ' than the lookup objects themselves.
        NutritionRelatedCondition = New ObservableCollection(Of Object)(NutritionRelatedConditionOptions.ConvertAll(Of Lookup.HealthConditionVM)(Function(x) New Lookup.HealthConditionVM(x)))
        SelectedNutritionRelatedCondition = New ObservableCollection(Of Object)(NutritionRelatedConditions.ConvertAll(Of Lookup.HealthConditionVM)(Function(x) New Lookup.HealthConditionVM(x)))

        Dim PregnancyHealthConditionIDs As List(Of Integer) = m_PregnancyModel.WomanPregnancyInducedHealthConditions.Select(Function(x) x.HealthCondition.ID).ToList
        Dim PregnancyRelatedConditions = pregnancyHealthConditions.Where(Function(x) PregnancyHealthConditionIDs.Contains(x.ID)).ToList
        Dim PregnancyRelatedConditionsOptions = pregnancyHealthConditions.Except(PregnancyRelatedConditions).ToList

        PregnancyRelatedConditions.ForEach(Sub(x)
                                               ' Same rule as for the nutrition list: at most one
                                               ' stored entry per condition ID.
                                               x.CommentThreadID = m_PregnancyModel.WomanPregnancyInducedHealthConditions.Where(Function(y) y.HealthCondition.ID = x.ID).Select(Function(z) z.CommentThreadID).SingleOrDefault
                                           End Sub)

        PregnancyInducedHealthConditions = New ObservableCollection(Of Object)(PregnancyRelatedConditionsOptions.ConvertAll(Of Lookup.HealthConditionVM)(Function(x) New Lookup.HealthConditionVM(x)))
        SelectedPregnancyInducedCondition = New ObservableCollection(Of Object)(PregnancyRelatedConditions.ConvertAll(Of Lookup.HealthConditionVM)(Function(x) New Lookup.HealthConditionVM(x)))


        'LaborMedications setup
        Dim LaborMedicationIDs As List(Of Integer) = m_PregnancyModel.PregnancyLaborMedications.Select(Function(x) x.LaborMedicationID).ToList
        ' Same split as the conditions, but matched on each stored LaborMedicationID, with no
        ' comment threads involved.
        Dim WomanLaborMedications = Configuration.Current.LaborMedications.Where(Function(x) LaborMedicationIDs.Contains(x.ID)).ToList
        Dim LaborMedicationsOptions = Configuration.Current.LaborMedications.Except(WomanLaborMedications).ToList

        LaborMedications = New ObservableCollection(Of Object)(LaborMedicationsOptions.ConvertAll(Of Lookup.LaborMedication)(Function(x) New Lookup.LaborMedication(x)))
        SelectedLaborMedications = New ObservableCollection(Of Object)(WomanLaborMedications.ConvertAll(Of Lookup.LaborMedication)(Function(x) New Lookup.LaborMedication(x)))

        ' Each row is wrapped once here; the selected home below must be one of these wrappers, so
        ' it is matched by ID.
        m_MedicalHomes = Configuration.Current.MedicalHomes.Select(Function(_Item) New Lookup.MedicalHome(_Item)).ToList()

        'Get assigned medical home
        If m_PregnancyModel.MedicalHomeID.HasValue Then
            ' An ID with no matching home leaves the selection at Nothing.
            m_SelectedMedicalHome = m_MedicalHomes.Where(Function(Item) Item.ID = m_PregnancyModel.MedicalHomeID).FirstOrDefault()
        End If
        'Determine infant fetus count and delivery date from most recent infant birth
        If Not m_PregnancyModel.DeliveryDate.HasValue AndAlso Me.m_Woman.WicCategory <> WicCategory.Pregnant Then
            ' Candidates are family members whose category is BirthInfant, who are not foster
            ' children, and who are not yet tied to a pregnancy (no outcome, or an outcome without
            ' one). They must also be allowed to auto-link, and are ordered newest birth first.
            ' IsChild is tested first, so the DirectCasts only run on children.
            Dim _InfantDOBs = (From _Infant In Individuals
                                Where _Infant.IsChild AndAlso
                                _Infant.GetWICCategory = WicCategory.BirthInfant AndAlso
                                Not DirectCast(_Infant, Child).IsFosterChild AndAlso
                                (DirectCast(_Infant, Child).PregnancyOutcome Is Nothing OrElse
                                (DirectCast(_Infant, Child).PregnancyOutcome IsNot Nothing AndAlso DirectCast(_Infant, Child).PregnancyOutcome.Pregnancy Is Nothing)) AndAlso
                                DirectCast(_Infant, Child).CanBeAutoDYADLinked
                                Order By _Infant.DateOfBirth Descending).ToList()

            Dim infantDOB As Date? = Nothing

            If _InfantDOBs.Count > 0 Then
                ' The list is sorted newest first, so the first item is the most recent birth.
                infantDOB = _InfantDOBs.Item(0).DateOfBirth
            End If

            If infantDOB.HasValue Then
                m_DeliveryDate = infantDOB
                ' The field was set directly, so the bound properties are notified here.
                RaisePropertyChanged("DeliveryDate")
                RaisePropertyChanged("IsFetusCountAndPregnancyOutcomesEnabled")

                ' Births within four days of the delivery date count as the same delivery.
                ' Example: infants born 3 June and 5 June plus one born 20 January give delivery
                ' date 5 June and count 2.
                Me.InfantFetusCount = (From _Infant In _InfantDOBs
                                       Where Math.Abs(DateDiff(DateInterval.Day, _Infant.DateOfBirth, Me.DeliveryDate)) <= 4).Count()

            End If
        End If

        'Store the full LoadList to be applied to all PO's in case Woman has multiple infant to link
        If m_PregnancyModel.PregnancyOutcomes.Count > 0 Then
            ' Built once and shared by every outcome row, so all rows offer the same children.
            Dim loadedLinkList As List(Of Individual) = Me.LoadLinkList()

            ' With no count, or a count of 0, the number of stored outcomes is used instead.
            If Not m_InfantFetusCount.HasValue OrElse (m_InfantFetusCount IsNot Nothing AndAlso
            m_InfantFetusCount = 0) Then
                m_InfantFetusCount = m_PregnancyModel.PregnancyOutcomes.Count
            End If

            For I = 0 To m_PregnancyModel.PregnancyOutcomes.Count - 1
                Dim hasLinkedChild As Boolean = False

                ' A child counts as linked only if it belongs to the woman's current family.
                If m_PregnancyModel.PregnancyOutcomes(I).ChildID IsNot Nothing AndAlso
                    m_PregnancyModel.PregnancyOutcomes(I).Child.FamilyID = m_Woman.FamilyID Then

                    hasLinkedChild = True

                End If

                ' Rows are numbered from 1 and inherit the page's read-only flag and message box.
                m_PregOutcomeVMs.Add(New PregOutcomeControlVM(m_Application, m_PregnancyModel.PregnancyOutcomes(I), I + 1, CInt(Me.InfantFetusCount), Me.DeliveryDate, False, loadedLinkList, hasLinkedChild) With {
                    .PageIsReadOnly = Me.PageIsReadOnly,
                    .MessageBoxVM = Me.MessageBoxVM
                    })
            Next

            If Not m_DeliveryDate.HasValue Then
                ' If still undated, the newest birth date among the rows' linked children becomes
                ' the delivery date; rows without a child are ignored.
                Dim _DeliveryDate As DateTime? = m_PregOutcomeVMs.Where(Function(_Item) _Item.ChildID IsNot Nothing).Select(Function(_Item) CType(_Item.Child.DateOfBirth, DateTime?)).OrderByDescending(Function(DateOfBirth) DateOfBirth).FirstOrDefault()
                If _DeliveryDate.HasValue Then m_DeliveryDate = _DeliveryDate
            End If

            ' Whatever was derived above, the count is finally set to the number of outcomes.
            Me.InfantFetusCount = m_PregnancyModel.PregnancyOutcomes.Count
        Else
            If m_InfantFetusCount.HasValue AndAlso m_InfantFetusCount > 0 Then
                ' With no outcomes, a positive count held in the field is passed through the
                ' property setter again.
                Me.InfantFetusCount = m_InfantFetusCount
            End If
        End If

        Dim _PreviousWomanPostpartumPregnancy As Tormevo.Model.Pregnancy = Nothing
        ' When this application is for a pregnancy with an ID, that pregnancy is left out of the
        ' history, so its own data is not taken as the previous pregnancy.
        If m_Application.WICCategoryID = WicCategory.Pregnant AndAlso m_Application.PregnancyID IsNot Nothing Then
            'Ignore the Pregnancy record with the same pregnancy progression so its latest data is not used when re-entering the pregnancy for 12 months after the original entry
            _PreviousWomanPostpartumPregnancy = (From _DD In m_Woman.GetPregnancyHistory Where (Not _DD.ID = m_Application.PregnancyID) Order By _DD.DeliveryDate Descending).FirstOrDefault()
        Else
            ' Nothing sorts below any date, so descending order puts undated pregnancies last; the
            ' first item is the latest dated one unless none has a date.
            _PreviousWomanPostpartumPregnancy = (From _DD In m_Woman.GetPregnancyHistory Order By _DD.DeliveryDate Descending).FirstOrDefault()
        End If

        ' The previous delivery date is set only when the chosen pregnancy has one; otherwise the
        ' field is left as it was.
        If _PreviousWomanPostpartumPregnancy IsNot Nothing AndAlso _PreviousWomanPostpartumPregnancy.DeliveryDate.HasValue Then m_PreviousMostRecentDeliveryDate = _PreviousWomanPostpartumPregnancy.DeliveryDate.Value

        'Add pre-pregnancy height if found
        Dim previousWomanHeight As Length = m_PregnancyModel.GetWomanLatestHeight()
        ' UpdateWeightAtDelivery, called next, reads m_DeliveryDate, so it must run after the
        ' delivery date has been settled above.
        If previousWomanHeight IsNot Nothing Then Me.m_PrePregnancyHeight = previousWomanHeight
        'Add current weight at delivery
        UpdateWeightAtDelivery()

        ' False when the family has no assessment contact.
        m_HasCurrentNicotineUse = Not Me.Family.FamilyAssessmentContact Is Nothing AndAlso Me.Family.FamilyAssessmentContact.HasCurrentNicotineUse
        ' The handlers are attached only after the collections are filled, so the initial fill
        ' does not write back to the model or set PageIsDirty.
        AddHandler Me.m_SelectedNutritionRelatedCondition.CollectionChanged, AddressOf Me.oc_selectedHealthCondition
        AddHandler Me.m_SelectedLaborMedications.CollectionChanged, AddressOf Me.oc_selectedLaborMedications
        AddHandler Me.m_SelectedPregnancyInducedCondition.CollectionChanged, AddressOf Me.oc_selectedPregInducedHealthCond

        'Applied globally for all Household screen updates.
        ListenforErrorChanges = True
    End Sub



#End Region 'End of Methods

    ''' <summary>The nutrition related conditions not chosen (offered to pick from).</summary>
    Public Property NutritionRelatedCondition As ObservableCollection(Of Object)
        Get
            Return m_NutritionRelatedCondition
        End Get
        Set(value As ObservableCollection(Of Object))
            m_NutritionRelatedCondition = value
            RaisePropertyChanged("NutritionRelatedCondition")
        End Set
    End Property

    ''' <summary>The nutrition related conditions chosen for the pregnancy.</summary>
    Public Property SelectedNutritionRelatedCondition As ObservableCollection(Of Object)
        Get
            Return m_SelectedNutritionRelatedCondition
        End Get
        Set(value As ObservableCollection(Of Object))
            ' Replacing the collection does not move the CollectionChanged handler that Initialize
            ' attached; the handler stays on the collection it was attached to.
            m_SelectedNutritionRelatedCondition = value
            RaisePropertyChanged("SelectedNutritionRelatedCondition")
        End Set
    End Property

    ''' <summary>The pregnancy induced conditions not chosen (offered to pick from).</summary>
    Public Property PregnancyInducedHealthConditions As ObservableCollection(Of Object)
        Get
            Return m_PregnancyInducedHealthConditions
        End Get
        Set(value As ObservableCollection(Of Object))
            m_PregnancyInducedHealthConditions = value
            RaisePropertyChanged("PregnancyInducedHealthConditions")
        End Set
    End Property

    ''' <summary>The pregnancy induced conditions chosen for the pregnancy.</summary>
    Public Property SelectedPregnancyInducedCondition As ObservableCollection(Of Object)
        Get
            Return m_SelectedPregnancyInducedCondition
        End Get
        Set(value As ObservableCollection(Of Object))
            ' The same applies here: the handler stays on the collection Initialize filled.
            m_SelectedPregnancyInducedCondition = value
            RaisePropertyChanged("SelectedPregnancyInducedCondition")
        End Set
    End Property

    ''' <summary>The labor medications not chosen (offered to pick from).</summary>
    Public Property LaborMedications As ObservableCollection(Of Object)
        Get
            Return m_LaborMedications
        End Get
        Set(value As ObservableCollection(Of Object))
            m_LaborMedications = value
            RaisePropertyChanged("LaborMedications")
        End Set
    End Property

    ''' <summary>The labor medications chosen for the pregnancy.</summary>
    Public Property SelectedLaborMedications As ObservableCollection(Of Object)
        Get
            Return m_SelectedLaborMedications
        End Get
        Set(value As ObservableCollection(Of Object))
            ' As with the conditions, the handler stays on the collection Initialize filled.
            m_SelectedLaborMedications = value
            RaisePropertyChanged("SelectedLaborMedications")
        End Set
    End Property

    ''' <summary>Takes the pregnancy's stored answers into the page's fields (no validation, no dirty flag).</summary>
    Private Sub InitializeLocals()
        ' Fields are assigned directly, so no property setters run.
        m_DeliveryDate = m_PregnancyModel.DeliveryDate
        m_CigarettePrePregnancy = m_PregnancyModel.CigarettePrePregnancy
        m_CigaretteLastTrimester = m_PregnancyModel.CigaretteLastTrimester
        m_CigarettePostpartum = m_PregnancyModel.CigarettePostpartum
        m_DrinksPrePregnancy = m_PregnancyModel.DrinksPrePregnancy
        m_DrinksLastTrimester = m_PregnancyModel.DrinksLastTrimester
        m_Gravida = m_PregnancyModel.Gravida
        m_Para = m_PregnancyModel.Para
        m_PrePregnancyWeight = m_PregnancyModel.PrePregnancyWeight
        m_WeightAtDelivery = m_PregnancyModel.WeightAtDelivery
        ' A missing list becomes an empty one, so later code can call Select, Count and ForEach on
        ' these lists without null checks.
        If m_PregnancyModel.WomanMedicalHealthConditions Is Nothing Then m_PregnancyModel.WomanMedicalHealthConditions = New List(Of WomanMedicalHealthCondition)
        If m_PregnancyModel.WomanPregnancyInducedHealthConditions Is Nothing Then m_PregnancyModel.WomanPregnancyInducedHealthConditions = New List(Of WomanPregnancyInducedHealthCondition)
        If m_PregnancyModel.PregnancyLaborMedications Is Nothing Then m_PregnancyModel.PregnancyLaborMedications = New List(Of PregnancyLaborMedication)
        If m_PregnancyModel.PregnancyOutcomes Is Nothing Then m_PregnancyModel.PregnancyOutcomes = New List(Of PregnancyOutcome)
        ' An existing row collection is kept, not replaced.
        If m_PregOutcomeVMs Is Nothing Then m_PregOutcomeVMs = New ObservableCollection(Of PregOutcomeControlVM)
    End Sub

    ''' <summary>The chosen nutrition related conditions become the pregnancy's medical conditions (their comment threads kept).</summary>
    Private Sub oc_selectedHealthCondition(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' The old list is kept so that comment threads survive the rebuild below.
        Dim previous = m_PregnancyModel.WomanMedicalHealthConditions
        ' The whole list is rebuilt from the chosen collection on any change, and e is ignored.
        ' Each condition keeps the thread of an earlier entry with the same ID. Example: old
        ' entries {7→15} plus a newly chosen 9 give {7→15, 9→default}.
        m_PregnancyModel.WomanMedicalHealthConditions = m_SelectedNutritionRelatedCondition.OfType(Of Lookup.HealthConditionVM)().Select(Function(_C) New WomanMedicalHealthCondition With {
            .HealthCondition = _C.HealthConditionModel,
            .CommentThreadID = previous.Where(Function(_P) _P.HealthCondition IsNot Nothing AndAlso _P.HealthCondition.ID = _C.HealthConditionModel.ID).Select(Function(_P) _P.CommentThreadID).FirstOrDefault()}).ToList()
        PageIsDirty = True
    End Sub

    ''' <summary>The chosen pregnancy induced conditions become the pregnancy's (their comment threads kept).</summary>
    Private Sub oc_selectedPregInducedHealthCond(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        Dim previous = m_PregnancyModel.WomanPregnancyInducedHealthConditions
        ' Same rebuild as for the nutrition conditions, matched by condition ID.
        m_PregnancyModel.WomanPregnancyInducedHealthConditions = m_SelectedPregnancyInducedCondition.OfType(Of Lookup.HealthConditionVM)().Select(Function(_C) New WomanPregnancyInducedHealthCondition With {
            .HealthCondition = _C.HealthConditionModel,
            .CommentThreadID = previous.Where(Function(_P) _P.HealthCondition IsNot Nothing AndAlso _P.HealthCondition.ID = _C.HealthConditionModel.ID).Select(Function(_P) _P.CommentThreadID).FirstOrDefault()}).ToList()
        PageIsDirty = True
    End Sub

    ''' <summary>The chosen labor medications become the pregnancy's.</summary>
    Private Sub oc_selectedLaborMedications(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        ' Rebuilt from IDs only; no other field of the earlier entries is carried over.
        m_PregnancyModel.PregnancyLaborMedications = m_SelectedLaborMedications.OfType(Of Lookup.LaborMedication)().Select(Function(_M) New PregnancyLaborMedication With {.LaborMedicationID = _M.LaborMedicationModel.ID}).ToList()
        PageIsDirty = True
    End Sub

    ''' <summary>The members of the woman's family who are alive (as stored when the family holds none).</summary>
    Public ReadOnly Property Individuals As List(Of Individual)
        Get
            ' Without a family, a new empty list is returned on each call.
            If m_Family Is Nothing Then Return New List(Of Individual)
            ' When LivingIndividuals is Nothing, members are loaded by family ID and those with a
            ' DeceasedDate are dropped; this load happens on every call.
            Return If(m_Family.LivingIndividuals, Model.Family.GetIndividuals(m_Family.ID).Where(Function(_I) Not _I.DeceasedDate.HasValue).ToList())
        End Get
    End Property

    ''' <summary>
    ''' The children an outcome of this pregnancy may be linked to: the family's children not
    ''' linked to another pregnancy's outcome, and those already linked to this one's.
    ''' </summary>
    Private Function LoadLinkList() As List(Of Individual)
        ' A HashSet of the child IDs already on this pregnancy's outcomes, used for lookups.
        Dim linkedHere As New HashSet(Of Integer)(m_PregnancyModel.PregnancyOutcomes.Where(Function(_O) _O.ChildID.HasValue).Select(Function(_O) _O.ChildID.Value))
        ' Results are ordered newest birth first and cast back to Individual to match what the
        ' rows expect.
        Return Individuals.OfType(Of Child)().Where(Function(_C) linkedHere.Contains(_C.ID) OrElse _C.PregnancyOutcome Is Nothing OrElse _C.PregnancyOutcome.Pregnancy Is Nothing OrElse _C.PregnancyOutcome.PregnancyID = m_PregnancyModel.ID) _
            .OrderByDescending(Function(_C) _C.DateOfBirth).Cast(Of Individual)().ToList()
    End Function

    ''' <summary>
    ''' Takes the woman's height and weight contact measured on the delivery date (if any): its
    ''' weight becomes the weight at delivery when the pregnancy has none yet.
    ''' </summary>
    Private Sub UpdateWeightAtDelivery()
        ' Both fields are reset first, so a contact from an earlier delivery date is not kept when
        ' the date changes or is cleared.
        m_WeightAtDeliveryWomanAnthropometricContact = Nothing
        m_UpdateWeightAtDeliveryWomanAnthropometricContact = False
        If Not m_DeliveryDate.HasValue Then Return
        m_WomanAnthropometricHistoryList = m_Woman.GetAnthropometricContactHistoryForWoman()
        ' Matched on the calendar date only, ignoring time. The first matching entry in the
        ' history's order wins.
        Dim onDelivery As WomanAnthropometricContactHistoryItem = m_WomanAnthropometricHistoryList.FirstOrDefault(Function(_H) _H.MeasurementDate.Date = m_DeliveryDate.Value.Date)
        If onDelivery Is Nothing Then Return
        ' The contact is remembered even when its weight is not used below.
        m_WeightAtDeliveryWomanAnthropometricContact = onDelivery.Contact
        ' A stored weight at delivery is never overwritten. An invalid or missing contact weight
        ' is not copied.
        If m_WeightAtDelivery Is Nothing AndAlso onDelivery.Contact.Weight IsNot Nothing AndAlso onDelivery.Contact.Weight.IsValid Then
            m_WeightAtDelivery = onDelivery.Contact.Weight
            RaisePropertyChanged("WeightAtDelivery")
        End If
    End Sub

    ''' <summary>Rebuilds the outcome rows for the current delivery date and infant/fetus count.</summary>
    Private Sub RefreshPregnancyOutcomes()
        ' Rows are always rebuilt from scratch, never patched.
        If m_PregOutcomeVMs Is Nothing Then m_PregOutcomeVMs = New ObservableCollection(Of PregOutcomeControlVM)
        m_PregOutcomeVMs.Clear()
        Dim linkList As List(Of Individual) = LoadLinkList()
        ' One row per stored outcome, in list order.
        For I As Integer = 0 To m_PregnancyModel.PregnancyOutcomes.Count - 1
            Dim outcome As PregnancyOutcome = m_PregnancyModel.PregnancyOutcomes(I)
            ' Unlike Initialize, this also checks that Child is loaded before reading its
            ' FamilyID.
            Dim hasLinkedChild As Boolean = outcome.ChildID.HasValue AndAlso outcome.Child IsNot Nothing AndAlso outcome.Child.FamilyID = m_Woman.FamilyID
            ' With no count set, each row is given the outcome count. Example: a count of Nothing
            ' and two outcomes give rows 1 and 2, each told the count is 2.
            m_PregOutcomeVMs.Add(New PregOutcomeControlVM(m_Application, outcome, I + 1, If(m_InfantFetusCount, m_PregnancyModel.PregnancyOutcomes.Count), m_DeliveryDate, False, linkList, hasLinkedChild) With {
                .PageIsReadOnly = Me.PageIsReadOnly,
                .MessageBoxVM = Me.MessageBoxVM
            })
        Next
        ' The collection instance is reused, so this explicit notification is raised after the
        ' rebuild.
        RaisePropertyChanged("PregOutcomeVMs")
    End Sub


End Class
