' Drives the attendance-and-issuance view for one nutrition education class taken from a calendar
' entry. It loads the class and its attendee records, builds one PrepareFamilyFoodInstruments row
' per family, and lets the user add families, mark attendance, save, issue food instruments, open
' or close the class, and remove families. The constructor wires events and loads the topic, then
' InitializeSelectedFamily reads the class mode and picks a loader. Each save path walks the rows'
' family, aggregation and member nesting to build attendee lists. Closing paths raise
' EducationClassSaveOrClose with the scheduled date and a message.
Imports Tormevo.Framework
Imports System.Windows.Input
Imports System.Collections.Specialized
Imports Tormevo.Utility.Events
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Clinic.ViewModel.Lookup
Imports System.Collections.ObjectModel
Imports Tormevo.Model

''' <summary>
''' Validation, dirty-page, message box and property-change helpers are called through Me but
''' declared elsewhere. The ClassState held in State decides which loader ran at start and which
''' save command OnCancelConfirmation runs.
''' </summary>
Public Class AttendanceAndIssuance
    Inherits ViewModelBase

#Region "Constructors"

    ''' <summary>
    ''' The calendar entry supplies two IDs: its ID finds the class, and its EventSubType ID finds
    ''' the topic. InitializeSelectedFamily runs last because its loaders filter members by
    ''' m_WicCategoryList, so the topic must be loaded before it.
    ''' </summary>
    Public Sub New(ByVal CalendarClass As CalendarClass)
        m_CalendarEvent = CalendarClass

        ' These handlers are attached to events on the PrepareFamilyFoodInstruments type, not to
        ' one row. A change in any row therefore reaches this view model until the ShowPopup
        ' setter removes the handlers.
        AddHandler PrepareFamilyFoodInstruments.ExpandedRowChanged, AddressOf OnExpandedRowChanged
        AddHandler PrepareFamilyFoodInstruments.OnIssueSelectionChanged, AddressOf OnIssueSelectionChanged
        AddHandler PrepareFamilyFoodInstruments.OnAttendeeSelectionChanged, AddressOf OnAttendeeSelectionChanged

        'Initialize SelectFamily view model here. We need to initialize on attendace and issue view because the 
        'child view does not update when we initilize it in the attendace view.
        SelectFamilyVM = New SelectFamily()
        'Add the handler for the selected family
        AddHandler m_SelectFamilyVM.FamilySelected, AddressOf OnFamilySelected

        'Add the handler for the selected platoon family
        AddHandler m_SelectFamilyVM.FamilyResultSelected, AddressOf OnFamilyResultSelected

        'Get the list of Categories which will come from CalendarViewModel
        m_WicCategoryList = NutritionEducationTopic.GetNutritionEducationTopicByID(m_CalendarEvent.EventSubType.ID)

        ' Keeps only the configured WIC categories whose ID appears as ctWICCategoryID in the
        ' topic's categories, in the order of ConfigurationVM.WicCategories. For example, if the
        ' topic lists categories 2 and 5 and configuration holds 1 through 6, the result is
        ' categories 2 and 5.
        Dim WicCategoriesList As List(Of Lookup.WicCategory) = (From _item In ConfigurationVM.WicCategories.Where(Function(ByVal _item As Lookup.WicCategory)
                                                                                                                       Return m_WicCategoryList.NutritionEducationTopicCategories.Any(Function(_A) _A.ctWICCategoryID = _item.ID)
                                                                                                                   End Function) Select _item).ToList()

        ' Builds a comma-separated label; two categories named A and B give "A, B". When no
        ' category matches, WicCategoriesName stays Nothing.
        For Each category As Lookup.WicCategory In WicCategoriesList
            If Me.WicCategoriesName Is Nothing Then
                Me.WicCategoriesName = category.Name
            Else
                Me.WicCategoriesName = Me.WicCategoriesName + ", " + category.Name
            End If
        Next

        ' The rows built here need the topic categories loaded above to decide which members may
        ' be marked as attended.
        InitializeSelectedFamily()

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Starts a fresh row list, loads the class for the calendar entry and maps its stored mode
    ''' onto State. The configured Opened mode maps to NotStarted, PartiallyConducted maps to
    ''' Opened, and any other mode maps to Closed. It then sets the Save and Open Class buttons and
    ''' clears the dirty flag.
    ''' </summary>
    Private Sub InitializeSelectedFamily()
        'Initialize the SelectedFamilyList and BPCancelList
        m_PrepareFamilyFoodInstrumentsList = New ThreadSafeObservableCollection(Of PrepareFamilyFoodInstruments)
        ' The CollectionChanged handler is hooked before any loader runs, so each row the loaders
        ' add passes through OnAttendeListChanged and updates the Save button.
        Dim notifyCollectionChangedInterface As INotifyCollectionChanged
        notifyCollectionChangedInterface = m_PrepareFamilyFoodInstrumentsList
        AddHandler notifyCollectionChangedInterface.CollectionChanged, AddressOf Me.OnAttendeListChanged

        'Need to check the status of the Class (Not Start, Open, Closed)
        m_NutritionEducationClass = New NutritionEducationClass
        ' The new instance only serves to call GetNutritionEducationClass, and its result replaces
        ' it. That result may be Nothing; then no branch below runs, State keeps its default
        ' NotStarted, and the list stays empty.
        m_NutritionEducationClass = m_NutritionEducationClass.GetNutritionEducationClass(m_CalendarEvent.ID)

        ' With no class found, the row list stays empty. Save is then disabled, and Open Class is
        ' disabled by the check further down.
        If Not m_NutritionEducationClass Is Nothing Then

            'Check for Closed Class
            If m_NutritionEducationClass.ctNutritionEducationClassModeID = (From _Item In ConfigurationVM.NutritionEducationClassModes Where _Item.ID = Tormevo.Model.AppointmentModule.NutritionEducationClassMode.Opened Select _Item.ID).FirstOrDefault Then
                ' If a mode is missing from ConfigurationVM, its FirstOrDefault lookup yields 0,
                ' so the comparison is then made against 0.
                State = ClassState.NotStarted

                'WIC Category Topic appears under family name and the Attendees may or may not be checked when saving the Class.
                'Resolution: Set ClassStatus Global property to 'NotStarted' 
                m_ClassStatus = ClassState.NotStarted
                ' The field is written directly, so no CanAddToQueue change is raised. Only this
                ' not-started branch lets ContinueSave queue communications.
                m_CanAddToQueue = True

                'Only able to add and remove attendees from the list.
                'Need to populate the data before the user add or remove attendees
                InitializingDataForNotStartedClass()

            ElseIf m_NutritionEducationClass.ctNutritionEducationClassModeID = (From _Item In ConfigurationVM.NutritionEducationClassModes Where _Item.ID = Tormevo.Model.AppointmentModule.NutritionEducationClassMode.PartiallyConducted Select _Item.ID).FirstOrDefault Then
                ' A partially conducted class loads as Opened, which enables the attendance and
                ' issuance features.
                State = ClassState.Opened

                'WIC Category Topic appears under family name and the Attendees may or may not be checked when saving the Class.
                'Resolution: Set ClassStatus Global property to ''Open'
                m_ClassStatus = ClassState.Opened

                ' Opened classes never queue communications on save.
                m_CanAddToQueue = False

                ' Members whose attendance is already Completed are shown checked and locked.
                InitializingDataForOpenClass()
            Else
                'Closing Class Radiobutton still enabled
                State = ClassState.Closed

                'WIC Category Topic appears under family name and the Attendees may or may not be checked when saving the Class.
                'Resolution: Set ClassStatus Global property to 'Closed'
                m_ClassStatus = ClassState.Closed

                ' Closed classes never queue communications either.
                m_CanAddToQueue = False

                ' Closed classes reuse the open-class loader, so completed attendees appear
                ' checked and locked as they do for open classes.
                InitializingDataForOpenClass()

                ' IsDisableAttendees starts True; it is turned off only for a closed class here
                ' and in OnCloseClassConfirm.
                IsDisableAttendees = False
            End If
        End If

        ' This repeats the rule in OnAttendeListChanged, because the loaders may add no rows and
        ' then the handler never fires.
        If PrepareFamilyFoodInstrumentsList.Count = 0 Then
            IsSaveButtonEnabled = False
        Else
            IsSaveButtonEnabled = True
        End If

        'If the scheduled date is equal to Today then the 'IsOpenClassButtonEnabled should be true
        If m_NutritionEducationClass IsNot Nothing AndAlso Tormevo.Model.TormevoDate.Today.Date = ScheduledDate Then
            ' The null check comes first because ScheduledDate reads the class directly. Open
            ' Class is offered only when today's date equals the scheduled date.
            IsOpenClassButtonEnabled = True
        Else
            IsOpenClassButtonEnabled = False
        End If

        ' reset the PageIsDirty variable
        PageIsDirty = False

        ' Both properties are announced together after the load so the view refreshes them at
        ' once.
        RaisePropertyChanged("NutritionEducationClass", "PrepareFamilyFoodInstrumentsList")
    End Sub

    ''' <summary>
    ''' Builds rows only from attendees whose status matches the configured ID 1. If 1 is not
    ''' configured, the lookup yields 0 and the filter matches status 0. Each member helper in a row
    ''' is linked to its registration, and its checkbox is enabled only when its WIC category
    ''' belongs to the topic.
    ''' </summary>
    Private Sub InitializingDataForNotStartedClass()
        'Filtering to only get the attendees whose status = 1(Registered)
        m_NutritionEducationClassAttendees = (From _item In m_NutritionEducationClass.NutritionEducationClassAttendees Where _item.ctNutritionEducationStatusID = (From _Status In ConfigurationVM.NutritionEducationStatuses Where _Status.ID = 1 Select _Status.ID).FirstOrDefault Select _item).ToList()

        'Only populate attendees who has been registered to this class from the Calendar
        Dim FamilyIDList As List(Of Integer) = (From _AttendeeId In m_NutritionEducationClassAttendees Select _AttendeeId.FamilyID).Distinct.ToList
        ' Distinct gives one row per family even when several members registered. For example,
        ' attendees from families 7, 7 and 9 give rows for families 7 and 9.
        For Each FamilyId As Integer In FamilyIDList

            ' These are the registrations of the current family only; the member lookup below
            ' searches this subset.
            Dim FamilyNutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee) = (From _item In m_NutritionEducationClassAttendees Where _item.FamilyID = FamilyId Select _item).ToList

            ' The family is loaded by its integer ID, and the row then builds its own aggregations
            ' and members from it.
            Dim Family As Model.Family = Model.Family.GetFamily(FamilyId)

            'Instead of populating the ActiveBPCPanel, we are now prepopulate the PrepareFamilyFoodInstrumentsList
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(Family)
            ' Rows built in this view never ask for a signature.
            PrepareFamilyFoodInstruments.PromptForSignature = False

            ' Each row holds FamilyAggregations, and each aggregation holds the member helpers.
            ' Every attendance loop in this class walks this same nesting.
            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each FoodInstrumentHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers

                    ' FamilyId came from the attendee list, so this subset always has at least one
                    ' entry. The lookup therefore always runs, and a member with no registration
                    ' gets Nothing instead of this blank instance.
                    Dim NutritionEducationClassAttendee As NutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    If Not FamilyNutritionEducationClassAttendeeList Is Nothing AndAlso FamilyNutritionEducationClassAttendeeList.Count > 0 Then
                        NutritionEducationClassAttendee = (From _item In FamilyNutritionEducationClassAttendeeList Where _item.IndividualID = FoodInstrumentHelper.FoodInstrumentIssuance.Individual.ID).FirstOrDefault
                    End If
                    ' Save, close and remove later read the attendee back from the issuance. When
                    ' it is Nothing, those paths skip the member.
                    FoodInstrumentHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee = NutritionEducationClassAttendee

                    'Check if Individual is Eligible for WICCategory Topic
                    'We are using this Category to find the eligible individual for this particular Topic
                    Dim WICCategoryID As Integer = (From _w As Lookup.WicCategory In ConfigurationVM.WicCategories Where _w.ID = FoodInstrumentHelper.FoodInstrumentIssuance.Individual.GetWICCategory() Select _w.ID).SingleOrDefault()
                    ' SingleOrDefault yields 0 when the member's category is not configured. A
                    ' member whose category is 3, under a topic with categories 2 and 3, gets an
                    ' enabled checkbox; with category 4 it does not.
                    Dim nutritionEducationTopicCategory As NutritionEducationTopicCategory = (From _item In m_WicCategoryList.NutritionEducationTopicCategories Where _item.ctWICCategoryID = WICCategoryID).FirstOrDefault()
                    ' Only members in one of the topic's categories can be ticked as attended, and
                    ' the save loops keep only enabled members.
                    If nutritionEducationTopicCategory IsNot Nothing Then
                        FoodInstrumentHelper.IsAttendedEnabled = True
                    Else
                        FoodInstrumentHelper.IsAttendedEnabled = False
                    End If

                Next
            Next
            ' Adding the row fires OnAttendeListChanged, which enables the Save button.
            Me.PrepareFamilyFoodInstrumentsList.Add(PrepareFamilyFoodInstruments)
            ' Both header states count over the whole list, so they are recomputed after each add
            ' to stay right as rows pile up.
            OnIssueSelectionChanged()
            OnAttendeeSelectionChanged()
        Next
    End Sub

    ''' <summary>
    ''' Keeps every attendee except status 5. Members already at status 2 are checked and locked,
    ''' and other eligible members stay editable.
    ''' </summary>
    Private Sub InitializingDataForOpenClass()

        'Filtering to only get the attendees whose status <> 5(No Show)
        'Keep showing the selected attendees
        m_NutritionEducationClassAttendees = (From _item In m_NutritionEducationClass.NutritionEducationClassAttendees Where Not (_item.ctNutritionEducationStatusID = 5) Select _item).ToList()

        'We just need to populate the families who have been registered to attend this Class and not the entire family members
        Dim displayAttendeeFamilyIDList As List(Of Integer) = (From _AttendeeId In m_NutritionEducationClassAttendees Select _AttendeeId.FamilyID).Distinct.ToList
        ' One row per distinct family, built in the same way as in the not-started loader.
        For Each FamilyId As Integer In displayAttendeeFamilyIDList

            Dim FamilyNutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee) = (From _item In m_NutritionEducationClassAttendees Where _item.FamilyID = FamilyId Select _item).ToList

            Dim Family As Model.Family = Model.Family.GetFamily(FamilyId)

            'Instead of populating the ActiveBPCPanel, we are now prepopulate the PrepareFamilyFoodInstrumentsList
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(Family)
            PrepareFamilyFoodInstruments.PromptForSignature = False

            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each FoodInstrumentHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers

                    ' The family subset is never empty here, so members with no kept registration
                    ' end up with Nothing.
                    Dim NutritionEducationClassAttendee As NutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    If Not FamilyNutritionEducationClassAttendeeList Is Nothing AndAlso FamilyNutritionEducationClassAttendeeList.Count > 0 Then
                        NutritionEducationClassAttendee = (From _item In FamilyNutritionEducationClassAttendeeList Where _item.IndividualID = FoodInstrumentHelper.FoodInstrumentIssuance.Individual.ID).FirstOrDefault
                    End If

                    ' Attendees with status 5 were filtered out above, so their members also get
                    ' Nothing and are skipped by the save loops.
                    FoodInstrumentHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee = NutritionEducationClassAttendee

                    'Check the IsAttended checkbox and disable it if Status = 2(Completed)
                    If NutritionEducationClassAttendee IsNot Nothing AndAlso NutritionEducationClassAttendee.ctNutritionEducationStatusID = 2 Then
                        ' IsAttendedEnabled is left False for these members, so later saves and
                        ' the close do not rewrite their completed status.
                        FoodInstrumentHelper.IsAttended = True
                        FoodInstrumentHelper.IsAttendedEnabled = False
                    End If

                    'Check if Individual is Eligible for WICCategory Topic
                    'We are using this Category to find the eligible individual for this particular Topic
                    Dim WICCategoryID As Integer = (From _w As Lookup.WicCategory In ConfigurationVM.WicCategories Where _w.ID = FoodInstrumentHelper.FoodInstrumentIssuance.Individual.GetWICCategory() Select _w.ID).SingleOrDefault()
                    ' The member's category is found in configuration (0 if missing) and then
                    ' matched against the topic's categories.
                    Dim nutritionEducationTopicCategory As NutritionEducationTopicCategory = (From _item In m_WicCategoryList.NutritionEducationTopicCategories Where _item.ctWICCategoryID = WICCategoryID).FirstOrDefault()
                    ' The empty Else leaves IsAttendedEnabled as it was: False for members locked
                    ' above, and the helper's own value for members outside the topic.
                    If nutritionEducationTopicCategory IsNot Nothing AndAlso FoodInstrumentHelper.IsAttended = False Then
                        FoodInstrumentHelper.IsAttendedEnabled = True
                    Else
                    End If

                Next
            Next
            ' Adding the row fires OnAttendeListChanged; the header states are then recomputed
            ' over the whole list.
            Me.PrepareFamilyFoodInstrumentsList.Add(PrepareFamilyFoodInstruments)
            OnIssueSelectionChanged()
            OnAttendeeSelectionChanged()
        Next

        ' Announces the list once more after the whole load is done.
        RaisePropertyChanged("PrepareFamilyFoodInstrumentsList")
    End Sub

    ''' <summary>
    ''' The header "issue" box is True only when every row is selected; with 3 rows and 2 selected
    ''' it is False. An empty list gives 0 = 0, so True. The field is written instead of the
    ''' property, because the setter would push the value back into every row.
    ''' </summary>
    Private Sub OnIssueSelectionChanged()
        Dim SelectedCount As Integer = (From _Item In PrepareFamilyFoodInstrumentsList Where _Item.IsSelected = True).Count

        If SelectedCount = PrepareFamilyFoodInstrumentsList.Count Then
            m_IsIssueSelected = True
        Else
            m_IsIssueSelected = False
        End If

        ' notify change
        Me.RaisePropertyChanged("IsIssueSelected")
    End Sub

    ''' <summary>
    ''' Same rule for the header "attended" box over the rows' IsAttended values, including True for
    ''' an empty list. The field is written directly so the rows are not overwritten.
    ''' </summary>
    Private Sub OnAttendeeSelectionChanged()
        Dim SelectedCount As Integer = (From _Item In PrepareFamilyFoodInstrumentsList Where _Item.IsAttended = True).Count

        If SelectedCount = PrepareFamilyFoodInstrumentsList.Count Then
            m_IsAttendeSelected = True
        Else
            m_IsAttendeSelected = False
        End If

        ' notify change
        Me.RaisePropertyChanged("IsAttendeSelected")
    End Sub

    ''' <summary>
    ''' Both Case branches are empty; only the row count after the change matters.
    ''' </summary>
    Private Sub OnAttendeListChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
            Case NotifyCollectionChangedAction.Remove
        End Select

        ' Save is enabled while at least one row exists, so removing the last family disables it.
        If PrepareFamilyFoodInstrumentsList.Count = 0 Then
            IsSaveButtonEnabled = False
        Else
            IsSaveButtonEnabled = True
        End If
    End Sub

    'Check if the Selected Family is already added to the Class Rooster
    Private Sub OnFamilyResultSelected(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
        ' The family goes into a Shared field, so every instance of this class sees it through
        ' SelectedFamily.
        m_SelectedFamily = e.SelectedFamily

        ' For families picked from search results, only the duplicate check runs here; adding them
        ' happens elsewhere.
        CheckSelectedFamily()
    End Sub

    ''' <summary>
    ''' Collects the members of any row whose individual belongs to m_SelectedFamily. Finding even
    ''' one means the family is already on the roster, and a FamilyExists error is raised.
    ''' </summary>
    Private Sub CheckSelectedFamily()
        Dim FamilyMembers As New List(Of FoodInstrumentIssuanceHelper)

        'create the list of all family members that already exist in the class
        For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each _FoodInstrumentIssuanceHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers
                    If _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.Family.ID = m_SelectedFamily.ID Then
                        FamilyMembers.Add(_FoodInstrumentIssuanceHelper)
                    End If
                Next
            Next
        Next

        'Check if they are already enrolled
        If FamilyMembers.Count > 0 Then
            ' Clearing before adding leaves a single FamilyExists message, even when the same
            ' family is checked again.
            ClearValidationErrors("FamilyExists")
            AddValidationError("FamilyExists", StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.ValidationErrorMessages.FamilyExists, MessageType.Erratum)
        Else
            ClearValidationErrors("FamilyExists")
        End If

        ' Refreshes the summary so the error appears or disappears at once.
        UpdateValidationErrorSummary()
    End Sub

    'Check if any of the Family Members is Eligible for a Category
    Private Sub CheckCategoryEligible()
        'Eligible members should have a Category EBT Active FoodInstrument (WIC, WIC Lolipop, WICFMNP, WICCFP)
        ClearValidationErrors("CategoryEligible")
        ' Both keys are cleared on each check so that errors left by an earlier family do not
        ' block this one.
        ClearValidationErrors("FamilyNotEligible")

        ' Works on the family held in m_SelectedFamily.
        Dim EligibleFoodInstrumentIssuanceMembers As IList(Of Tormevo.Model.FoodInstrumentIssuance) = FoodIssuance.GetEligibleFoodInstrumentIssuanceMembers(m_SelectedFamily)

        'If there is no No Family Members with Active Category Foodinstrument
        If EligibleFoodInstrumentIssuanceMembers.Count = 0 Then
            ' With no eligible member, the second check is pointless and only CategoryEligible is
            ' reported.
            AddValidationError("CategoryEligible", StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.ValidationErrorMessages.CategoryEligible, MessageType.Erratum)
        Else
            'Check if selected Wic Category is Family Topic
            If Not m_WicCategoryList.IsFamilyTopic Then
                ' A family topic accepts any eligible member; other topics need at least one
                ' member whose category is among the topic's categories.
                Dim WicCategoryIDList As New List(Of Integer)

                ' The loop stops at the first member whose category matches. The list left behind
                ' therefore belongs to the matching member, or to the last one checked. For
                ' example, with members in categories 1 and 4 and a topic with category 4, the
                ' loop ends on the second member with one match.
                For Each FoodInstrumentIssuance As FoodInstrumentIssuance In EligibleFoodInstrumentIssuanceMembers
                    'Check if there is at least one member with the same Category as the topic
                    WicCategoryIDList = (From nutritionEducationClassCategory As NutritionEducationTopicCategory In m_WicCategoryList.NutritionEducationTopicCategories Where nutritionEducationClassCategory.WicCategory.ID = FoodInstrumentIssuance.Individual.GetWICCategory() Select nutritionEducationClassCategory.ID).ToList()
                    If WicCategoryIDList.Count > 0 Then 'it is a good match
                        'get out of loop
                        Exit For
                    End If
                Next

                'Editing an existing WIC Category will only fire the Otherwise Statement         
                If WicCategoryIDList.Count = 0 Then
                    ' No member matched any topic category, so the family cannot join this topic.
                    AddValidationError("FamilyNotEligible", StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.ValidationErrorMessages.ClassEligible, MessageType.Erratum)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fired when the search view picks a family for adding, as opposed to FamilyResultSelected,
    ''' which only triggers the duplicate check.
    ''' </summary>
    Private Sub OnFamilySelected(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
        UpdateSelectedFamily(e.SelectedFamily)
    End Sub

    ''' <summary>
    ''' Runs the eligibility check, then adds a row for the family only when IsValid holds. Unlike
    ''' the loaders, each member gets a fresh, never-saved attendee object, so ContinueSave can
    ''' later save it as a new registration. The dirty flag is set so Cancel asks before discarding
    ''' the change.
    ''' </summary>
    Private Sub UpdateSelectedFamily(ByVal Family As Model.Family)
        'Check if any of the Family Members is Eligible for a Category
        CheckCategoryEligible()

        ' Eligibility errors raised just above stop the add, and so can any other error still
        ' present.
        If Me.IsValid Then
            'Instead of populating the ActiveBPCPanel, we are now prepopulate the PrepareFamilyFoodInstrumentsList
            Dim FamilyNutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee) = (From _item In m_NutritionEducationClassAttendees Where _item.FamilyID = Family.ID Select _item).ToList

            ' The row builds its aggregations and members from the chosen family.
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = New PrepareFamilyFoodInstruments(Family)
            ' Rows added here never ask for a signature, the same as loaded rows.
            PrepareFamilyFoodInstruments.PromptForSignature = False

            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each FoodInstrumentHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers
                    Dim NutritionEducationClassAttendee As NutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    ' A blank attendee is attached to every member, not only to eligible ones.
                    ' ContinueSave and the close path still keep only members with
                    ' IsAttendedEnabled.
                    FoodInstrumentHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee = NutritionEducationClassAttendee

                    'Check if Individual is Eligible for WICCategory Topic
                    'We are using this Category to find the eligible individual for this particular Topic
                    Dim WICCategoryID As Integer = (From _w As Lookup.WicCategory In ConfigurationVM.WicCategories Where _w.ID = FoodInstrumentHelper.FoodInstrumentIssuance.Individual.GetWICCategory() Select _w.ID).SingleOrDefault()
                    Dim nutritionEducationTopicCategory As NutritionEducationTopicCategory = (From _item In m_WicCategoryList.NutritionEducationTopicCategories Where _item.ctWICCategoryID = WICCategoryID).FirstOrDefault()
                    ' For a family topic, every member is enabled whatever their category.
                    If nutritionEducationTopicCategory IsNot Nothing OrElse m_WicCategoryList.IsFamilyTopic Then
                        FoodInstrumentHelper.IsAttendedEnabled = True
                    Else
                        FoodInstrumentHelper.IsAttendedEnabled = False
                    End If

                Next
            Next
            ' The add fires OnAttendeListChanged, which enables Save. PageIsDirty makes Cancel ask
            ' for confirmation.
            Me.PrepareFamilyFoodInstrumentsList.Add(PrepareFamilyFoodInstruments)
            Me.PageIsDirty = True
            OnIssueSelectionChanged()
            OnAttendeeSelectionChanged()
        End If

        ' Shows or hides the summary to match the errors left by the eligibility check.
        UpdateValidationErrorSummary()
    End Sub

    ''' <summary>
    ''' Setting False before True forces a change even when the summary was already visible, so the
    ''' errors are shown again.
    ''' </summary>
    Private Sub UpdateValidationErrorSummary()
        If Me.ValidationErrors.Count > 0 Then
            Me.IsValidationErrorSummaryVisible = False
            Me.IsValidationErrorSummaryVisible = True
        Else
            Me.IsValidationErrorSummaryVisible = False
        End If
    End Sub

    ''' <summary>
    ''' Validate clears all errors and then rejects saves after the class has ended. The errors are
    ''' cleared again only after a successful path.
    ''' </summary>
    Private Sub OnSave(ByVal o As Object)
        If (Validate()) Then
            ContinueSave()
            Me.ClearAllValidationErrors()
        End If
    End Sub

    ''' <summary>
    ''' Saves only new registrations: attendees with ID 0 on enabled members. Each gets the class,
    ''' family, individual, high-risk flag, Registered status and today's date. Records that already
    ''' exist are left as they are. Afterwards it may queue communications, closes the view and
    ''' raises EducationClassSaveOrClose with the result message.
    ''' </summary>
    Private Sub ContinueSave()
        Dim NutritionEducationClassAttendeeList As New List(Of NutritionEducationClassAttendee)

        For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each _FoodInstrumentIssuanceHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers

                    'Saving the member with IsAttendedEnable=True (eligible for category sesion)
                    Dim nutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    ' The blank instance is replaced by the member's stored attendee, which may be
                    ' Nothing.
                    nutritionEducationClassAttendee = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee

                    ' An ID of 0 marks an attendee that has not been stored yet, such as the blank
                    ' ones added by UpdateSelectedFamily.
                    If Not nutritionEducationClassAttendee Is Nothing AndAlso nutritionEducationClassAttendee.ID = 0 AndAlso _FoodInstrumentIssuanceHelper.IsAttendedEnabled Then
                        nutritionEducationClassAttendee.NutritionEducationClassID = m_NutritionEducationClass.ID
                        nutritionEducationClassAttendee.FamilyID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.FamilyID
                        nutritionEducationClassAttendee.IndividualID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.ID
                        nutritionEducationClassAttendee.IsHighRisk = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.IsHighRisk
                        ' Uses the configured status with ID 1, or 0 if none is configured.
                        nutritionEducationClassAttendee.ctNutritionEducationStatusID = (From _Status In ConfigurationVM.NutritionEducationStatuses Where _Status.ID = 1 Select _Status.ID).FirstOrDefault()
                        nutritionEducationClassAttendee.DateAdded = TormevoDate.Today
                        NutritionEducationClassAttendeeList.Add(nutritionEducationClassAttendee)
                    End If
                Next
            Next
        Next

        ' The save is called even when no attendee qualified and the list is empty.
        Dim SaveSuccess As Boolean = NutritionEducationClass.SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList)

        Dim PostMsg As String
        If SaveSuccess Then
            PostMsg = StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveSuccess

            ' The non-short-circuit And evaluates both flags. Queueing needs IsCommunication
            ' (default True) and CanAddToQueue, which is True only after loading a not-started
            ' class.
            If IsCommunication And CanAddToQueue Then
                Dim Success = Model.CommunicationQueue.AddOrUpdateNutritionEducationToCommunicationQueue(NutritionEducationClassAttendeeList)
            End If
        Else
            PostMsg = StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveFail
        End If

        ' Closing the popup also detaches the row-level event handlers in the ShowPopup setter.
        ShowPopup = False

        ' The calendar receives the scheduled date to reselect, plus the success or failure text.
        RaiseEvent EducationClassSaveOrClose(ScheduledDate, PostMsg)

    End Sub

    'create a list of pairs where a value could not be stored (current request or last request timed out)
    Private Sub ShowEBTResponses(Of T)(ByVal pairs As List(Of EBTRequestResponsePair(Of T)))
        ' Acts only when at least one pair is an unrecoverable failure. It then closes this view
        ' and opens the EBT response popup instead.
        If pairs IsNot Nothing AndAlso pairs.Any(Function(r) r.IsUnrecoverableFailure()) Then
            ShowPopup = False
            Dim list As List(Of EBTRequestResponsePair(Of T)) = pairs.Where(Function(r) r.IsUnrecoverableFailure()).ToList()
            ' The popup is given the requests and responses of every pair, not only the failed
            ' ones.
            ResponseMessagePopup = New EBTResponseMessagePopup(pairs.GetRequests(), pairs.GetResponses())
            ResponseMessagePopup.ShowPopup = True
        End If

    End Sub

    ''' <summary>
    ''' Item1 of the result reports whether the attendee save worked; only then is DoPostSaveProcess
    ''' run. Item2 reports expired medical documentation; then the method returns early and leaves
    ''' the view and its errors visible.
    ''' </summary>
    Private Sub OnSaveAndIssue(ByVal o As Object)
        'simplified this logic to be less confusing
        Dim SaveAndIssuePartialOrSuccess = ContinueSaveAndIssue()

        'NOTE:  SaveAndIssuePartialOrSuccess.Item1 -> SaveSuccess or PartialSuccess
        '       SaveAndIssuePartialOrSuccess.Item2 -> FamilyHasExpiredMedicalDocument

        If SaveAndIssuePartialOrSuccess.Item1 = True Then
            ' Locks the saved attendance checkboxes and raises EducationClassSaveOrClose a second
            ' time, with no message.
            DoPostSaveProcess()
        End If

        ' Returning here keeps the expired-documentation errors added by ContinueSaveAndIssue on
        ' screen, because ClearAllValidationErrors is skipped.
        If SaveAndIssuePartialOrSuccess.Item2 = True Then
            Exit Sub
            'bail if this is true.
            'continuesave assigns the class to the family when this is true.  if we call close class, then familyid is reset to 0
            'and save fails.  ideally, we should close class at this point, but b/c of the scenario bail from continue save and we
            'have a closeclass process without family id.
        End If

        ' Reached only when no family had expired documentation.
        Me.ClearAllValidationErrors()
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Works in two phases. First it saves every enabled member that has an attendee record, as
    ''' Completed if ticked or Registered if not. Then it issues food instruments for each selected,
    ''' issuable row and builds one combined message. It returns the attendee-save result and
    ''' whether any family had expired medical documentation.
    ''' </summary>
    Private Function ContinueSaveAndIssue() As Tuple(Of Boolean, Boolean)
        'this was extracted from a conditional with lots of nested ors and ands and was confusing to read
        Dim EBTCheckAndExit = False
        Dim EBTCheckMessage = String.Empty

        Dim NutritionEducationClassAttendeeList As New List(Of NutritionEducationClassAttendee)
        Dim NEClassAttendeeSaveSuccess As Boolean = False

        For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                Dim AttendedCount As Integer = 0
                Dim AttendeeCount As Integer = 0
                For Each _FoodInstrumentIssuanceHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers
                    Dim nutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    nutritionEducationClassAttendee = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee
                    ' Unlike ContinueSave, there is no ID check, so records that already exist are
                    ' updated as well as new ones saved.
                    If Not nutritionEducationClassAttendee Is Nothing AndAlso _FoodInstrumentIssuanceHelper.IsAttendedEnabled = True Then
                        With nutritionEducationClassAttendee
                            .NutritionEducationClassID = m_NutritionEducationClass.ID
                            .FamilyID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.FamilyID
                            .IndividualID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.ID
                            .IsHighRisk = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.IsHighRisk

                            If _FoodInstrumentIssuanceHelper.IsAttended = False Then
                                ' An unticked member stays Registered; only ticked members become
                                ' Completed.
                                .ctNutritionEducationStatusID = 1 'Registered
                                .DateAdded = TormevoDate.Today
                            Else
                                ' Status 2 is the same value the open loader treats as completed
                                ' and locks.
                                .ctNutritionEducationStatusID = 2 'Completed
                                .DateAdded = TormevoDate.Today
                                AttendedCount = AttendedCount + 1
                            End If
                        End With
                        AttendeeCount = AttendeeCount + 1
                        NutritionEducationClassAttendeeList.Add(nutritionEducationClassAttendee)
                    End If
                Next
            Next
        Next

        ' The attendee save happens before issuance, so an issuance failure does not undo it.
        NEClassAttendeeSaveSuccess = NutritionEducationClass.SaveOrUpdateNutritionEducationClassAttendee(NutritionEducationClassAttendeeList)

        'empty list is necessary for Issue() parameter
        Dim returnObjects As New List(Of FoodIssuanceReturnObject)

        ' An exception here only posts a warning. The returned tuple still carries the save result
        ' and any expired-documentation flag set before the throw.
        Try
            Dim IssuanceSuccess As Boolean = False
            Dim IssuanceMessage As String = String.Empty

            For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
                For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                    ' Only an exact match of this header text flags the family. Its messages are
                    ' appended to one string that is later split on '#'.
                    If FamilyAggregationHelper.ExpiredMedicalDocumentationHeader = "Expired Medical Documentation" Then
                        'Family has expired Medical Document
                        EBTCheckAndExit = True
                        ' Messages from every flagged aggregation and row are joined into one
                        ' string.
                        EBTCheckMessage &= FamilyAggregationHelper.ExpiredMedicalDocumentationMessage
                    End If
                Next

                ' Issues only for rows that are both able to issue and ticked in the Issue column.
                If PrepareFamilyFoodInstruments.CanIssue AndAlso PrepareFamilyFoodInstruments.IsSelected Then
                    ' The row's own no-benefits popup is suppressed; its message is gathered into
                    ' the combined text instead.
                    PrepareFamilyFoodInstruments.HideNoBenefitsPopup = True
                    ' IssuanceSuccess ends True if any row issued; a later failure keeps it True.
                    ' For example, success then failure gives True, and failure then failure gives
                    ' False.
                    If (PrepareFamilyFoodInstruments.IssueFoodInstruments()) Then
                        IssuanceSuccess = True
                    Else
                        IssuanceSuccess = False Or IssuanceSuccess
                        ' Each failure overwrites the message, so the last failing row's text is
                        ' the one shown.
                        IssuanceMessage = PrepareFamilyFoodInstruments.NoBenefitsMessage
                        ' Return objects are collected only from rows whose issuance failed.
                        If PrepareFamilyFoodInstruments.FoodIssuanceReturnObjects IsNot Nothing Then
                            returnObjects.AddRange(PrepareFamilyFoodInstruments.FoodIssuanceReturnObjects)
                        End If
                    End If
                End If
            Next

            Dim pairs = FoodIssuanceReturnObject.GetEBTAdjustBenefitResponses(returnObjects) '#1 sort, #2 process, #3 popup error
            'sort out all the failed transactions and log them appropriately
            Dim anyConcurrentIssues = returnObjects.Any(Function(r) If(r IsNot Nothing, r.ConcurrentOperationDetected, False))
            ' Null entries count as no problem in both checks.
            Dim anyInsufficentFormulas = returnObjects.Any(Function(r) If(r IsNot Nothing, r.FormulaInsufficient, False))
            Dim anyEBTBenefitAdjustments = pairs IsNot Nothing AndAlso pairs.Any(Function(r) r.IsUnrecoverableFailure()) 'since EBTBenefitlAdjustmentRequests that failed will get retried, messagebox will be displayed after each success
            ' Messages are built line by line with vbNewLine and trimmed before they are raised.
            Dim adjustmentsThatFailed As String = String.Empty
            If anyConcurrentIssues Then
                adjustmentsThatFailed &= StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.ConcurrentIssueFailed & vbNewLine
            End If
            If anyInsufficentFormulas Then
                adjustmentsThatFailed &= StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.FormulaInventoryIssueFailed & vbNewLine
            End If

            If anyEBTBenefitAdjustments Then
                ' Counts automatically voided instruments over the non-null return objects;
                ' objects reporting 2 and 3 give 5.
                Dim totalVoided As Integer = returnObjects.Where(Function(r) If(r IsNot Nothing, True, False)).Select(Function(r) r.GetAutomaticallyVoidedFoodInstrumentCount()).Sum()
                'the replaced count is always passed as 0 for now
                adjustmentsThatFailed &= String.Format(StringTable.Food.FoodInstrument.InformationMessages.EBTFoodBenefitsVoidedConfirmation, totalVoided, 0) & vbNewLine
            End If

            ' Any problem adds the SaveAborted line and drops the issuance message, so the
            ' branches below do not repeat it.
            If anyConcurrentIssues OrElse anyInsufficentFormulas OrElse anyEBTBenefitAdjustments Then
                adjustmentsThatFailed &= StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveAborted & vbNewLine
                IssuanceMessage = String.Empty 'clear issuance message
            End If

            ' Only the first matching outcome applies. Full success needs the attendee save, at
            ' least one issued row and no problem. Unrecoverable EBT failures go to the response
            ' popup. Otherwise any issuance counts as issue success, then a saved roster, then
            ' failure. Example: roster saved, no row issued and no problem gives
            ' SaveCompleteSuccess followed by the last no-benefits message.
            If NEClassAttendeeSaveSuccess AndAlso IssuanceSuccess AndAlso (Not anyConcurrentIssues AndAlso Not anyInsufficentFormulas AndAlso Not anyEBTBenefitAdjustments) Then
                adjustmentsThatFailed &= String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveAndIssueSuccess, TitleName) & vbNewLine
            ElseIf anyEBTBenefitAdjustments Then
                ' ShowEBTResponses closes this view and opens the EBT response popup.
                ShowEBTResponses(pairs)
            ElseIf IssuanceSuccess Then
                adjustmentsThatFailed &= StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.IssueSuccess & vbNewLine
            ElseIf NEClassAttendeeSaveSuccess Then
                adjustmentsThatFailed &= String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveCompleteSuccess, TitleName) & vbNewLine
                If Not String.IsNullOrWhiteSpace(IssuanceMessage) Then
                    adjustmentsThatFailed &= IssuanceMessage & vbNewLine
                End If
            Else
                adjustmentsThatFailed &= StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveFail & vbNewLine
                If Not String.IsNullOrWhiteSpace(IssuanceMessage) Then
                    adjustmentsThatFailed &= IssuanceMessage & vbNewLine
                End If
            End If

            'handle a message or warning for expired doc
            If EBTCheckAndExit Then
                ' Pieces of five characters or fewer, such as empty strings between consecutive
                ' '#' marks, are dropped. Every longer piece is added as an error under the same
                ' key.
                Dim Keys As String() = EBTCheckMessage.Split("#"c)
                For Each Key As String In Keys
                    If Key.Length > 5 Then
                        AddValidationError("SelectedPrepareFamilyFoodInstruments", Key, MessageType.Erratum)
                    End If
                Next

                ' Both the inline summary and the summary popup are shown. ShowPopup is left open
                ' so the user can read them.
                IsValidationErrorSummaryVisible = True
                ShowValidationErrorSummaryPopup = True

            Else
                ' Without expired documentation, the view closes here.
                ShowPopup = False
            End If

            ' Raised on every path that does not throw, including the expired-documentation path,
            ' with the combined message trimmed.
            RaiseEvent EducationClassSaveOrClose(ScheduledDate, adjustmentsThatFailed.Trim)
        Catch ex As Exception
            ' The exception is swallowed, and the caller still gets the tuple built below.
            PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentIssuanceFail, StatusMessageTypeEnum.Warning)
        End Try

        ' The tuple's second item tells OnSaveAndIssue to leave the view open.
        Return New Tuple(Of Boolean, Boolean)(NEClassAttendeeSaveSuccess, EBTCheckAndExit)
    End Function

    ''' <summary>
    ''' After a successful save, each enabled member ticked as attended gets a locked checkbox, the
    ''' same rule the open loader applies to completed members. It then clears the dirty flag and
    ''' raises EducationClassSaveOrClose with no message.
    ''' </summary>
    Private Sub DoPostSaveProcess()
        'Disable the Checkbox in the Grid
        For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
            For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                For Each _FoodInstrumentIssuanceHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers

                    'Saving the member with IsAttendedEnable=True (eligible for category sesion)
                    Dim nutritionEducationClassAttendee = New NutritionEducationClassAttendee
                    nutritionEducationClassAttendee = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee

                    ' Members without an attendee record, or not ticked, keep their checkbox
                    ' editable.
                    If Not nutritionEducationClassAttendee Is Nothing AndAlso _FoodInstrumentIssuanceHelper.IsAttendedEnabled = True AndAlso _FoodInstrumentIssuanceHelper.IsAttended Then
                        _FoodInstrumentIssuanceHelper.IsAttendedEnabled = False
                    End If
                Next
            Next
        Next

        ' reset the PageIsDirty variable
        PageIsDirty = False

        ' A Nothing message tells the calendar to refresh without posting new text.
        RaiseEvent EducationClassSaveOrClose(ScheduledDate, Nothing)
    End Sub

    ''' <summary>
    ''' A closed class never prompts, because its dirty flag is cleared first. Otherwise a dirty
    ''' page asks Yes, No or Cancel, and a clean page closes at once.
    ''' </summary>
    Private Sub OnCancel(ByVal o As Object)

        'remove the page is dirty when cancelling a closed class.
        'closed class saves when the user presses "yes" to close the class
        If Me.State = ClassState.Closed Then
            PageIsDirty = False
        End If

        If PageIsDirty Then
            ' OnCancelConfirmation receives the button the user pressed.
            ShowMessageBox(StringTable.GeneralCancelMessage, "Confirm Save", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation, AddressOf OnCancelConfirmation, False)
        Else
            ShowPopup = False
            RaiseEvent EducationClassSaveOrClose(ScheduledDate, Nothing)
        End If
    End Sub

    Private Sub OnCancelConfirmation(ByVal Param As MessageBoxButtonPressedEventArgs)

        ' Yes saves through the command for the current state: Save when not started, Save and
        ' Issue when opened. A closed class saves nothing here. Cancel leaves the view open.
        If Param.Result = MessageBoxResult.Yes Then
            If Me.State = ClassState.NotStarted Then
                SaveCommand.Execute(Nothing)
            ElseIf Me.State = ClassState.Opened Then
                SaveAndIssueCommand.Execute(Nothing)
            End If
            ShowPopup = False

        ElseIf Param.Result = MessageBoxResult.No Then
            ' No closes the view and discards the unsaved changes.
            ShowPopup = False
        End If
    End Sub

    ''' <summary>
    ''' For the currently selected row, sets every attached attendee to the configured status 5
    ''' dated today and collects them into a new SelectedFamilyAttendees list. With no row selected,
    ''' the list is left unchanged.
    ''' </summary>
    Private Sub LoadSelectedFamilyAttendees()
        If Not m_SelectedPrepareFamilyFoodInstruments Is Nothing Then
            SelectedFamilyAttendees = New List(Of NutritionEducationClassAttendee)
            For Each FamilyAggregationHelper As FamilyAggregationHelper In m_SelectedPrepareFamilyFoodInstruments.FamilyAggregations
                For Each FoodInstrumentHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers
                    Dim _NutritionEducationClassAttendee As NutritionEducationClassAttendee
                    _NutritionEducationClassAttendee = FoodInstrumentHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee
                    If Not _NutritionEducationClassAttendee Is Nothing Then
                        ' The attendee objects are changed in place, so the rows that hold them
                        ' see the new status too.
                        _NutritionEducationClassAttendee.ctNutritionEducationStatusID = (From _Status In ConfigurationVM.NutritionEducationStatuses Where _Status.ID = 5 Select _Status.ID).FirstOrDefault()
                        _NutritionEducationClassAttendee.DateAdded = TormevoDate.Today
                        SelectedFamilyAttendees.Add(_NutritionEducationClassAttendee)
                    End If
                Next
            Next

        End If
    End Sub

    ''' <summary>
    ''' Keeps SelectedPrepareFamilyFoodInstruments in step with the row the view reports as
    ''' selected.
    ''' </summary>
    Private Sub OnPrepareFoodInstrumentsSelectionChanged(ByVal PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments)
        SelectedPrepareFamilyFoodInstruments = PrepareFamilyFoodInstruments

    End Sub

    ''' <summary>
    ''' The class counts as full when the row count equals ActualMaxCapacity; 5 rows against a value
    ''' of 5 shows the full message. If no WIC ID was typed, the search popup opens and the last
    ''' search reruns. A typed ID is looked up: a match is checked for duplicates and added, and no
    ''' match opens the search popup.
    ''' </summary>
    Private Sub OnFamilySearch(ByVal param As Object)
        'this will reset the validation errors so that a user can search for a new family after receiving a validation error
        ClearAllValidationErrors()

        'the ActualMaxCapacity is the capacity slots - the NEClassAttendee already signed up count
        If (Not m_NutritionEducationClass Is Nothing AndAlso m_NutritionEducationClass.ActualMaxCapacity = PrepareFamilyFoodInstrumentsList.Count) Then
            ' No callback is passed, so OK only dismisses the message.
            ShowMessageBox(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.ClassFull, "Adding Attendees?", MessageBoxButton.OK, MessageBoxImage.Information, Nothing, False)
        Else
            ' An empty or Nothing WIC ID means the user must search instead.
            If String.IsNullOrEmpty(WICID) Then
                'Show the Search Family 
                m_SelectFamilyVM.ShowPopup = True

                'Check if the FamiliyResult is Populated from the last Search
                If Not m_SelectFamilyVM.FamilySearchVM.SearchResults Is Nothing AndAlso m_SelectFamilyVM.FamilySearchVM.SearchResults.Count > 0 Then
                    'Execute the Search Command
                    m_SelectFamilyVM.FamilySearchVM.SearchCommand.Execute(Nothing)
                End If
            Else
                'Check if the WicID matches a family and check if the Family is already on the Select List
                Dim _Family As Model.Family = Model.Family.GetFamily(WICID)
                ' The typed WIC ID is looked up directly as a string.
                If Not _Family Is Nothing Then
                    'Family with the same WICID found
                    m_SelectedFamily = _Family

                    ' m_SelectedFamily is set first because both the duplicate check and the
                    ' eligibility check read it.
                    CheckSelectedFamily()

                    ' A family already on the roster is not added twice; the FamilyExists error
                    ' stays visible.
                    If Not HasError("FamilyExists") Then
                        'The Family is not yet in the Select List
                        UpdateSelectedFamily(m_SelectedFamily)
                    End If

                Else
                    ' Need to open the Search Family when the WICD is not found on the database
                    m_SelectFamilyVM.ShowPopup = True

                    'Check if the FamiliyResult is Populated from the last Search
                    If Not m_SelectFamilyVM.FamilySearchVM.SearchResults Is Nothing AndAlso m_SelectFamilyVM.FamilySearchVM.SearchResults.Count > 0 Then
                        'Execute the Search Command
                        m_SelectFamilyVM.FamilySearchVM.SearchCommand.Execute(Nothing)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parameters that are not rows are ignored. The row is passed through the message box so that
    ''' the confirm handler receives it back.
    ''' </summary>
    Private Sub OnRemoveAttendee(ByVal o As Object)
        If TypeOf o Is PrepareFamilyFoodInstruments Then
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = CType(o, PrepareFamilyFoodInstruments)
            ' The confirm handler gets the row back as PassedParameter.
            ShowMessageBox(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.RemoveFamilyAttendeesConfirmation, "Remove Family Attendees - Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, PrepareFamilyFoodInstruments, AddressOf Me.OnRemoveAttendeeConfirm, False, False)
        End If
    End Sub

    ''' <summary>
    ''' On Yes, the selected row's attendees are marked, the family's registration for this class is
    ''' cancelled, and the row is removed. The dirty flag is cleared and EducationClassSaveOrClose
    ''' reports the result naming the first parent or guardian.
    ''' </summary>
    Private Sub OnRemoveAttendeeConfirm(ByVal e As MessageBoxButtonPressedEventArgs)

        If (e.Result = MessageBoxResult.Yes) Then
            ' This marks the attendees of SelectedPrepareFamilyFoodInstruments, which is the
            ' selected row, not the row passed to the confirmation.
            Me.LoadSelectedFamilyAttendees()
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = CType(e.PassedParameter, PrepareFamilyFoodInstruments)

            ' The cancellation is keyed by the family ID and the class ID, with Nothing as the
            ' middle argument.
            Dim success As Boolean = NutritionEducationClass.CancelNutritionEducationClassForFamily(PrepareFamilyFoodInstruments.Family.ID, Nothing, NutritionEducationClass.ID)

            Dim PostMsg As String
            If success Then
                PostMsg = String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.RemoveAttendeesSuccess, PrepareFamilyFoodInstruments.Family.ParentGuardian1.FullName)
            Else
                PostMsg = String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.RemoveAttendeesFail, PrepareFamilyFoodInstruments.Family.ParentGuardian1.FullName)
            End If

            ' The row is removed whether or not the cancellation succeeded. The removal fires
            ' OnAttendeListChanged, which may disable Save.
            PrepareFamilyFoodInstrumentsList.Remove(PrepareFamilyFoodInstruments)

            ' reset the PageIsDirty variable
            PageIsDirty = False

            ' Passes the success or failure text to the calendar without closing the popup.
            RaiseEvent EducationClassSaveOrClose(ScheduledDate, PostMsg)
        End If
    End Sub

    ''' <summary>
    ''' Switches the view to Opened at once, which raises the state-based flags including
    ''' ShowPreview. It disables queueing and stores the new mode on the class. The rows are not
    ''' reloaded.
    ''' </summary>
    Private Sub OnOpenClass(ByVal o As Object)

        State = ClassState.Opened

        ' Uses the property, so the change is announced, unlike the direct field writes made
        ' during loading.
        CanAddToQueue = False

        If Not m_NutritionEducationClass Is Nothing Then
            'change status to open
            Dim ClassMode As Tormevo.Model.AppointmentModule.NutritionEducationClassMode = Tormevo.Model.AppointmentModule.NutritionEducationClassMode.Opened
            ' Uses the model enum here, while load compares against the configured PartiallyConducted mode.
            NutritionEducationClass.ctNutritionEducationClassModeID = ClassMode
            ' Both the in-memory class and the stored record receive the new mode, keyed by the
            ' class ID.
            Dim isSuccess As NutritionEducationClass = NutritionEducationClass.UpdateNutritionEducationClass(NutritionEducationClass.ID, ClassMode)
        End If
    End Sub

    'Sessions: able to switch between sessions (opened/closed) without saving
    Private Sub OnCloseClass(ByVal o As Object)
        'show the message box with yes/no options
        ShowMessageBox(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.CloseClassConfirmation, "Closing Class Confirmation", MessageBoxButton.YesNo, MessageBoxImage.Question, AddressOf Me.OnCloseClassConfirm, False)
    End Sub

    ''' <summary>
    ''' On Yes, the view switches to Closed and all rows collapse. Each enabled member is recorded
    ''' as status 2 if ticked or 3 if not. The class mode is stored as Complete, then the attendees
    ''' are saved, the popup closes and the result is reported.
    ''' </summary>
    Private Sub OnCloseClassConfirm(ByVal e As MessageBoxButtonPressedEventArgs)
        If (e.Result = MessageBoxResult.Yes) Then
            State = ClassState.Closed

            CanAddToQueue = False

            ' The IsExpanded setter pushes False into every row.
            IsExpanded = False

            Dim newNutritionEducationClassAttendeeList As List(Of NutritionEducationClassAttendee) = New List(Of NutritionEducationClassAttendee)

            For Each PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
                For Each FamilyAggregationHelper As FamilyAggregationHelper In PrepareFamilyFoodInstruments.FamilyAggregations
                    For Each _FoodInstrumentIssuanceHelper As FoodInstrumentIssuanceHelper In FamilyAggregationHelper.FoodIssuanceMembers

                        'Saving the member with IsAttendedEnable=True (eligible for category session)
                        Dim nutritionEducationClassAttendee = New NutritionEducationClassAttendee
                        nutritionEducationClassAttendee = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.NutritionEducationClassAttendee

                        ' Members locked as completed at load have IsAttendedEnabled False, so
                        ' their stored status is not rewritten here.
                        If Not nutritionEducationClassAttendee Is Nothing AndAlso _FoodInstrumentIssuanceHelper.IsAttendedEnabled = True Then
                            With nutritionEducationClassAttendee
                                .NutritionEducationClassID = m_NutritionEducationClass.ID
                                .FamilyID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.FamilyID
                                .IndividualID = _FoodInstrumentIssuanceHelper.FoodInstrumentIssuance.Individual.ID
                                If _FoodInstrumentIssuanceHelper.IsAttended = False Then
                                    .ctNutritionEducationStatusID = 3 'No Show
                                    .DateAdded = TormevoDate.Today
                                Else
                                    .ctNutritionEducationStatusID = 2 'Attended
                                    .DateAdded = TormevoDate.Today
                                End If
                            End With
                            newNutritionEducationClassAttendeeList.Add(nutritionEducationClassAttendee)
                        End If
                    Next
                Next
            Next
            ' Without a loaded class, the mode update is skipped, but the attendee save below
            ' still runs.
            If Not m_NutritionEducationClass Is Nothing Then
                ' First throws if the Complete mode is missing from the configuration, where load uses
                ' FirstOrDefault.
                Dim ClassMode As Integer = (From _Item In ConfigurationVM.NutritionEducationClassModes Where _Item.ID = Tormevo.Model.AppointmentModule.NutritionEducationClassMode.Complete Select _Item.ID).First
                ' The in-memory class takes the new mode before the stored record is updated.
                NutritionEducationClass.ctNutritionEducationClassModeID = ClassMode
                Dim isSuccess As NutritionEducationClass = NutritionEducationClass.UpdateNutritionEducationClass(NutritionEducationClass.ID, ClassMode)
            End If


            ' Attendees are saved after the mode change, so a failed save still leaves the class
            ' marked Complete.
            Dim SaveSuccess As Boolean = NutritionEducationClass.SaveOrUpdateNutritionEducationClassAttendee(newNutritionEducationClassAttendeeList)

            Dim PostMsg As String
            If SaveSuccess Then
                PostMsg = String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveCloseSuccess, TitleName)
            Else
                PostMsg = String.Format(StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.InformationMessages.SaveCloseFail, TitleName)
            End If

            'Once a class is Closed, you cannot add another attendees unless you change the Status of the class
            'to Open and then save the class and then you can add attendess.
            IsDisableAttendees = False

            ' Closing the popup detaches the row-level handlers before the calendar is told.
            ShowPopup = False

            RaiseEvent EducationClassSaveOrClose(ScheduledDate, PostMsg)

        End If
    End Sub

    ''' <summary>
    ''' Selects the row, then opens its own issuance-frequency popup; any other parameter type does
    ''' nothing.
    ''' </summary>
    Private Sub OnEditIssuanceFreequency(ByVal CommandParameter As Object)
        If TypeOf CommandParameter Is PrepareFamilyFoodInstruments Then

            'Retrieve the PrepareFamilyFoodInstruments
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = CType(CommandParameter, PrepareFamilyFoodInstruments)

            'Assign the PrepareFamilyFoodInstruments to the SelectedPrepareFamilyFoodInstruments
            Me.SelectedPrepareFamilyFoodInstruments = PrepareFamilyFoodInstruments

            'Invoke the ConfigureIssuanceFrequency popup 
            PrepareFamilyFoodInstruments.ConfigureIssuanceFrequency.ShowPopup = True

        End If
    End Sub

    ''' <summary>
    ''' Selects the row, then opens its preview popup; any other parameter type does nothing.
    ''' </summary>
    Private Sub OnPreview(ByVal CommandParameter As Object)
        If TypeOf CommandParameter Is PrepareFamilyFoodInstruments Then
            'Retrieve the PrepareFamilyFoodInstruments
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = CType(CommandParameter, PrepareFamilyFoodInstruments)

            'Assign the PrepareFamilyFoodInstruments to the SelectedPrepareFamilyFoodInstruments
            SelectedPrepareFamilyFoodInstruments = PrepareFamilyFoodInstruments

            'Open the preview Modal
            PrepareFamilyFoodInstruments.Preview.ShowPopup = True
        End If
    End Sub

    ''' <summary>
    ''' Selects the row, then runs the row's own formula wizard command with no argument.
    ''' </summary>
    Private Sub OnFormulaWizardRequest(ByVal CommandParameter As Object)
        If TypeOf CommandParameter Is PrepareFamilyFoodInstruments Then
            'Retrieve the PrepareFamilyFoodInstruments
            Dim PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments = CType(CommandParameter, PrepareFamilyFoodInstruments)

            'Assign the PrepareFamilyFoodInstruments to the SelectedPrepareFamilyFoodInstruments
            SelectedPrepareFamilyFoodInstruments = PrepareFamilyFoodInstruments

            PrepareFamilyFoodInstruments.FormulaWizardCommand.Execute(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The header expand state is True while any row is expanded. The field is written directly
    ''' because the setter would push the value into every row. With no rows, nothing changes.
    ''' </summary>
    Private Sub OnExpandedRowChanged()
        'Check if there is still an expanded item left

        If Me.PrepareFamilyFoodInstrumentsList.Count > 0 Then
            m_IsExpanded = (From _Row In PrepareFamilyFoodInstrumentsList Where _Row.IsExpanded = True).Count > 0

            'Raise property changed 
            RaisePropertyChanged("IsExpanded")
        End If
    End Sub

    ''' <summary>
    ''' Rejects a save once the class has ended, which is counted as 6 minutes after the scheduled
    ''' start. It clears all errors first, so only this check decides the result.
    ''' </summary>
    Private Function Validate() As Boolean
        Me.ClearAllValidationErrors()

        ' Adds the start-time ticks to the date's ticks to get the start moment. A midnight date
        ' with a 09:00 start gives 09:00, and the cutoff becomes 09:06 that day.
        Dim scheduledEndDTS As DateTime = New Date(m_NutritionEducationClass.ScheduledDate.Ticks + m_NutritionEducationClass.ScheduledStartTime.Ticks).AddMinutes(6)

        If (TormevoDateTime.Now > scheduledEndDTS) Then
            Me.AddValidationError("InvalidAppointmentTime", StringTable.Appointment.Scheduling.NutritionEducationClassSchedule.ValidationErrorMessages.ClassEnded, MessageType.Erratum)
        End If

        Me.UpdateValidationErrorSummary()
        ' True when no error remains, which allows ContinueSave to run.
        Return Me.ValidationErrors.Count = 0
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Backing field for IsCommunicationEnabled.
    ''' </summary>
    Private m_IsCommunicationEnabled As Boolean

    ''' <summary>
    ''' The setter announces the change; the loaders write m_CanAddToQueue directly instead.
    ''' </summary>
    Public Property CanAddToQueue() As Boolean
        Get
            Return m_CanAddToQueue
        End Get
        Set(ByVal value As Boolean)
            m_CanAddToQueue = value
            RaisePropertyChanged("CanAddToQueue")
        End Set
    End Property
    Private m_CanAddToQueue As Boolean

    Public Property IsCommunicationEnabled() As Boolean
        Get
            Return m_IsCommunicationEnabled
        End Get
        Set(ByVal value As Boolean)
            m_IsCommunicationEnabled = value
            RaisePropertyChanged("IsCommunicationEnabled")
        End Set
    End Property
    Private m_IsConfidentiality As Boolean

    Public Property IsConfidentiality() As Boolean
        Get
            Return m_IsConfidentiality
        End Get
        Set(ByVal value As Boolean)
            m_IsConfidentiality = value
            RaisePropertyChanged("IsConfidentiality")
        End Set
    End Property

    ''' <summary>
    ''' Starts True, so queueing on save depends only on CanAddToQueue unless this is turned off.
    ''' </summary>
    Private m_IsCommunication As Boolean = True

    Public Property IsCommunication() As Boolean
        Get
            Return m_IsCommunication
        End Get
        Set(ByVal value As Boolean)
            m_IsCommunication = value
            RaisePropertyChanged("IsCommunication")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises every flag that derives from State, including ShowPreview, which also
    ''' depends on the clinic's EBT setting.
    ''' </summary>
    Private Property State() As ClassState
        Get
            Return Me.m_State
        End Get
        Set(ByVal value As ClassState)
            Me.m_State = value
            RaisePropertyChanged("IsClassNotStarted", "IsClassOpened", "IsClassClosed", "IsClassOpenedOrClosed", "ShowPreview")

        End Set
    End Property

    Public Property SelectedPrepareFamilyFoodInstruments() As PrepareFamilyFoodInstruments
        Get
            Return m_SelectedPrepareFamilyFoodInstruments
        End Get
        Set
            m_SelectedPrepareFamilyFoodInstruments = Value
            RaisePropertyChanged("SelectedPrepareFamilyFoodInstruments")
        End Set
    End Property

    ''' <summary>
    ''' Creates the collection on first read if none exists; InitializeSelectedFamily replaces it
    ''' through the field.
    ''' </summary>
    Public ReadOnly Property PrepareFamilyFoodInstrumentsList() As ThreadSafeObservableCollection(Of PrepareFamilyFoodInstruments)
        Get
            If (m_PrepareFamilyFoodInstrumentsList Is Nothing) Then
                m_PrepareFamilyFoodInstrumentsList = New ThreadSafeObservableCollection(Of PrepareFamilyFoodInstruments)
            End If

            Return Me.m_PrepareFamilyFoodInstrumentsList
        End Get

    End Property

    ''' <summary>
    ''' Setting the header box copies the value into every row whose IsSelected differs. Rows that
    ''' already match are not written again.
    ''' </summary>
    Public Property IsIssueSelected As Boolean
        Get
            Return m_IsIssueSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsIssueSelected = value

            For Each _PrepareFamilyFoodInstruments In PrepareFamilyFoodInstrumentsList
                'Assign the IsSelected Property to the PrepareFamilyFoodInstruments IsSelected Property
                If _PrepareFamilyFoodInstruments.IsSelected <> value Then
                    _PrepareFamilyFoodInstruments.IsSelected = value
                End If
            Next

            ' notify change
            Me.RaisePropertyChanged("IsIssueSelected")


        End Set

    End Property
    Private m_IsIssueSelected As Boolean


    ''' <summary>
    ''' Setting the header state expands or collapses every row through SetIsExpanded; with no rows,
    ''' only the field changes.
    ''' </summary>
    Public Property IsExpanded() As Boolean
        Get
            Return Me.m_IsExpanded
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsExpanded = value

            If Me.PrepareFamilyFoodInstrumentsList.Count <> 0 Then
                Dim _PrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments
                For Each _PrepareFamilyFoodInstruments In Me.PrepareFamilyFoodInstrumentsList
                    _PrepareFamilyFoodInstruments.SetIsExpanded(value)

                Next
            End If
            Me.RaisePropertyChanged("IsExpanded")
        End Set

    End Property
    Private m_IsExpanded As Boolean = False


    ''' <summary>
    ''' True for a class whose stored mode was the configured Opened mode, or when no class was
    ''' found.
    ''' </summary>
    Public ReadOnly Property IsClassNotStarted() As Boolean
        Get
            Return (Me.State = ClassState.NotStarted)
        End Get
    End Property
    ''' <summary>
    ''' True after a partially conducted class is loaded or after OnOpenClass runs.
    ''' </summary>
    Public ReadOnly Property IsClassOpened() As Boolean
        Get
            Return (Me.State = ClassState.Opened)
        End Get
    End Property
    ''' <summary>
    ''' True after a class in any other mode is loaded or after the close is confirmed.
    ''' </summary>
    Public ReadOnly Property IsClassClosed() As Boolean
        Get
            Return (Me.State = ClassState.Closed)
        End Get
    End Property
    Public ReadOnly Property IsClassOpenedOrClosed() As Boolean
        Get
            ' Uses the non-short-circuit Or; both sides only read State.
            Return (Me.IsClassOpened Or Me.IsClassClosed)
        End Get
    End Property

    ''' <summary>
    ''' The setter is private and only announces the new value.
    ''' </summary>
    Public Property SelectedFamilyList() As ObservableCollection(Of Model.Family)
        Get
            Return Me.m_SelectedFamilyList
        End Get
        Private Set(ByVal value As ObservableCollection(Of Model.Family))
            Me.m_SelectedFamilyList = value
            RaisePropertyChanged("SelectedFamilyList")
        End Set
    End Property
    ''' <summary>
    ''' Assigned once in the constructor; the handlers for the family-search events are attached to
    ''' this instance.
    ''' </summary>
    Public Property SelectFamilyVM() As SelectFamily
        Get
            Return m_SelectFamilyVM
        End Get
        Set(ByVal Value As SelectFamily)
            m_SelectFamilyVM = Value
            RaisePropertyChanged("SelectFamilyVM")
        End Set
    End Property

    Public ReadOnly Property CalendarEvent() As CalendarClass
        Get
            Return Me.m_CalendarEvent
        End Get
    End Property
    ''' <summary>
    ''' The setter does not raise a change notification.
    ''' </summary>
    Public Property NutritionEducationClass() As NutritionEducationClass
        Get
            Return Me.m_NutritionEducationClass
        End Get
        Set(ByVal Value As NutritionEducationClass)
            m_NutritionEducationClass = Value
        End Set
    End Property
    ''' <summary>
    ''' Shared across all instances; it is the same field that CheckSelectedFamily and
    ''' CheckCategoryEligible read.
    ''' </summary>
    Public Shared Property SelectedFamily() As Model.Family
        Get
            Return m_SelectedFamily
        End Get
        Set(ByVal value As Model.Family)
            m_SelectedFamily = value
        End Set
    End Property
    ''' <summary>
    ''' Shared across all instances, like SelectedFamily.
    ''' </summary>
    Public Shared Property SelectedIndividual() As Model.Individual
        Get
            Return m_SelectedIndividual
        End Get
        Set(ByVal value As Model.Individual)
            m_SelectedIndividual = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the family's WIC ID text, not its numeric ID, or Nothing when no family is selected.
    ''' </summary>
    Public ReadOnly Property SelectedFamilyID() As String
        Get

            If Not m_SelectedFamily Is Nothing Then
                Return m_SelectedFamily.WicId
            End If

            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns the selected individual's numeric ID as text, or Nothing when none is selected.
    ''' </summary>
    Public ReadOnly Property SelectedParticipantID() As String
        Get

            If Not m_SelectedIndividual Is Nothing Then
                Return m_SelectedIndividual.ID.ToString()
            End If

            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Save, cancel, close class, remove confirmation and the EBT response path all close the view
    ''' by setting this to False.
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return Me.m_ShowPopup
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowPopup = Value
            ' A closed popup is not opened again (the calendar builds a new view model each time),
            ' so the type-level handlers added in the constructor are removed here.
            If Not Value Then
                RemoveHandler PrepareFamilyFoodInstruments.ExpandedRowChanged, AddressOf OnExpandedRowChanged
                RemoveHandler PrepareFamilyFoodInstruments.OnIssueSelectionChanged, AddressOf OnIssueSelectionChanged
                RemoveHandler PrepareFamilyFoodInstruments.OnAttendeeSelectionChanged, AddressOf OnAttendeeSelectionChanged
            End If
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    ''' <summary>
    ''' Used as the format argument in the success and close messages.
    ''' </summary>
    Public Property TitleName() As String
        Get
            Return m_TitleName
        End Get
        Set
            m_TitleName = Value
            RaisePropertyChanged("TitleName")
        End Set
    End Property
    ''' <summary>
    ''' Assigned directly to the field in the constructor, so that load raises no change.
    ''' </summary>
    Public Property WicCategoryList() As NutritionEducationTopic
        Get
            Return m_WicCategoryList
        End Get
        Set
            m_WicCategoryList = Value
            RaisePropertyChanged("WicCategoryList")
        End Set
    End Property
    ''' <summary>
    ''' Filled by LoadSelectedFamilyAttendees with the attendees just set to status 5.
    ''' </summary>
    Public Property SelectedFamilyAttendees() As List(Of NutritionEducationClassAttendee)
        Get
            Return m_SelectedFamilyAttendees
        End Get
        Set
            m_SelectedFamilyAttendees = Value
            RaisePropertyChanged("SelectedFamilyAttendees")
        End Set
    End Property

    ''' <summary>
    ''' Setting the header box copies the value into every row whose IsAttended differs.
    ''' </summary>
    Public Property IsAttendeSelected As Boolean
        Get
            Return m_IsAttendeSelected
        End Get
        Set(ByVal value As Boolean)
            m_IsAttendeSelected = value

            For Each _PrepareFamilyFoodInstruments In PrepareFamilyFoodInstrumentsList
                'Assign the IsAttended Property to the PrepareFamilyFoodInstruments IsAttended Property
                If _PrepareFamilyFoodInstruments.IsAttended <> value Then
                    _PrepareFamilyFoodInstruments.IsAttended = value
                End If
            Next


            ' notify change
            Me.RaisePropertyChanged("IsAttendeSelected")


        End Set

    End Property
    Private m_IsAttendeSelected As Boolean

    ''' <summary>
    ''' Starts True until InitializeSelectedFamily and OnAttendeListChanged set it from the row
    ''' count.
    ''' </summary>
    Public Property IsSaveButtonEnabled() As Boolean
        Get
            Return Me.m_IsSaveButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsSaveButtonEnabled = value
            RaisePropertyChanged("IsSaveButtonEnabled")
        End Set
    End Property
    Private m_IsSaveButtonEnabled As Boolean = True

    ''' <summary>
    ''' Starts True and is set False only for closed classes.
    ''' </summary>
    Public Property IsDisableAttendees() As Boolean
        Get
            Return Me.m_IsDisableAttendees
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsDisableAttendees = value
            RaisePropertyChanged("IsDisableAttendees")
        End Set
    End Property
    Private m_IsDisableAttendees As Boolean = True

    ''' <summary>
    ''' Adds the start TimeSpan to Date.MinValue so it can be formatted as a short time, for example
    ''' 13:30 as "1:30 PM" in a US culture. A zero or negative start gives an empty string.
    ''' </summary>
    Public ReadOnly Property StartTimeDisplayValue() As String
        Get
            Dim result As String = String.Empty
            If (Me.m_NutritionEducationClass.ScheduledStartTime.Ticks > 0) Then
                Dim _time As Date = Date.MinValue
                _time = _time.Add(Me.m_NutritionEducationClass.ScheduledStartTime)
                result = _time.ToShortTimeString()
            End If


            Return result
        End Get
    End Property

    ''' <summary>
    ''' Uses the same formatting as the start time, applied to ScheduledEndTime.
    ''' </summary>
    Public ReadOnly Property EndTimeDisplayValue() As String
        Get
            Dim result As String = String.Empty
            If (Me.m_NutritionEducationClass.ScheduledEndTime.Ticks > 0) Then
                Dim _time As Date = Date.MinValue
                _time = _time.Add(Me.m_NutritionEducationClass.ScheduledEndTime)
                result = _time.ToShortTimeString()
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' This and the capacity and date properties below read m_NutritionEducationClass directly, so
    ''' they need a loaded class.
    ''' </summary>
    Public ReadOnly Property Capacity() As Integer
        Get
            Return Me.m_NutritionEducationClass.Capacity
        End Get
    End Property

    '(SAAM)Wic Appt:Number of attendees able to be added to later schedule sessions is incorrect.
    Public ReadOnly Property ActualCapacity() As Integer
        Get
            Return Me.m_NutritionEducationClass.ActualCapacity
        End Get
    End Property


    ''' <summary>
    ''' Passes the class's maximum capacity straight through.
    ''' </summary>
    Public ReadOnly Property MaximumCapacity() As Integer
        Get
            Return Me.m_NutritionEducationClass.MaximumCapacity
        End Get
    End Property

    '(SAAM)Wic Appt:Number of attendees able to be added to later schedule sessions is incorrect.
    Public ReadOnly Property ActualMaxCapacity() As Integer
        Get
            ' OnFamilySearch compares the row count with the class's own ActualMaxCapacity.
            Return Me.m_NutritionEducationClass.ActualMaxCapacity
        End Get
    End Property

    ''' <summary>
    ''' Used to enable Open Class, to build the end-of-class check, and as the date passed in
    ''' EducationClassSaveOrClose.
    ''' </summary>
    Public ReadOnly Property ScheduledDate() As DateTime
        Get
            Return Me.m_NutritionEducationClass.ScheduledDate
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Wic Categories Name
    ''' </summary>
    Public Property WicCategoriesName() As String
        Get
            Return m_WicCategoriesName
        End Get
        Set(ByVal value As String)
            m_WicCategoriesName = value
            RaisePropertyChanged("WicCategoriesName")
        End Set
    End Property

    ''' <summary>
    ''' Holds the WIC ID typed by the user; OnFamilySearch looks it up when it is not empty.
    ''' </summary>
    Public Property WICID() As String
        Get
            Return m_WICID
        End Get
        Set(ByVal value As String)
            m_WICID = value
            RaisePropertyChanged("WICID")
        End Set
    End Property
    ''' <summary>
    ''' Will be true if the current clinic is enrolled in EBT.
    ''' If false, allow preview information to be printed (e.g. receipts, food lists)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ShowPreview As Boolean
        Get
            ' IsEBTEnabled.Value throws when that nullable holds no value. The short-circuits
            ' above stop evaluation first for classes that are not opened and when there is no
            ' current clinic.
            Return Me.IsClassOpened AndAlso Model.Clinic.Current IsNot Nothing AndAlso Not Model.Clinic.Current.IsEBTEnabled.Value
        End Get
    End Property

    ''' <summary>
    ''' Set by InitializeSelectedFamily only.
    ''' </summary>
    Public Property IsOpenClassButtonEnabled() As Boolean
        Get
            Return Me.m_IsOpenClassButtonEnabled
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsOpenClassButtonEnabled = value
            RaisePropertyChanged("IsOpenClassButtonEnabled")
        End Set
    End Property
    Private m_IsOpenClassButtonEnabled As Boolean


#Region "Command Properties"
    ''' <summary>
    ''' Each getter builds a new RelayCommand, so bindings receive a fresh command object on every
    ''' read.
    ''' </summary>
    Public ReadOnly Property SearchFamilyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnFamilySearch)
        End Get
    End Property

    Public ReadOnly Property RemoveAttendeeCommand() As ICommand
        Get
            ' This command and the others using the PageIsReadOnly predicate are unavailable on
            ' read-only pages.
            Return New RelayCommand(AddressOf OnRemoveAttendee, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property OpenClassCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnOpenClass, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property CloseClassCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseClass, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SaveCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property SaveAndIssueCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveAndIssue, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Cancel has no CanExecute check, so the view can be closed even on a read-only page.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Has no CanExecute check, so preview works on read-only pages.
    ''' </summary>
    Public ReadOnly Property PreviewCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnPreview)
        End Get
    End Property

    Public ReadOnly Property FormulaWizardCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnFormulaWizardRequest)
        End Get
    End Property

    Public ReadOnly Property EditIssuanceFrequencyCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEditIssuanceFreequency)
        End Get
    End Property

    Private m_ResponseMessagePopup As EBTResponseMessagePopup
    ''' <summary>
    ''' A change is announced only when a different popup object is assigned.
    ''' </summary>
    Public Property ResponseMessagePopup As EBTResponseMessagePopup
        Get
            Return m_ResponseMessagePopup
        End Get
        Set
            If Not m_ResponseMessagePopup Is Value Then
                m_ResponseMessagePopup = Value
                Me.RaisePropertyChanged("ResponseMessagePopup")
            End If
        End Set
    End Property

#End Region

#End Region

#Region "Data"

    ''' <summary>
    ''' InitializeSelectedFamily maps the configured Opened mode to NotStarted, PartiallyConducted
    ''' to Opened, and all other modes to Closed.
    ''' </summary>
    Public Enum ClassState
        NotStarted = 0
        Opened = 1
        Closed = 2
    End Enum

    ''' <summary>
    ''' Shared and set only in InitializeSelectedFamily; opening or closing the class later changes
    ''' State but not this field.
    ''' </summary>
    Public Shared m_ClassStatus As ClassState


    ''' <summary>
    ''' Shared, so a family chosen in one instance is visible to every other instance.
    ''' </summary>
    Private Shared m_SelectedFamily As Model.Family
    Private Shared m_SelectedIndividual As Model.Individual
    Private m_State As ClassState
    Private m_SelectedFamilyList As ObservableCollection(Of Model.Family)
    Private m_SelectFamilyVM As SelectFamily 'Added to access SelectFamily ViewModel.
    Private m_CalendarEvent As CalendarClass
    ''' <summary>
    ''' Carries the date the calendar should reselect and an optional message, which is Nothing when
    ''' there is nothing new to show.
    ''' </summary>
    Public Event EducationClassSaveOrClose(ByVal DesiredSelectedDate As Nullable(Of DateTime), ByVal PostMsg As String)
    Private m_NutritionEducationClass As NutritionEducationClass
    Private _Individuals As List(Of Individual) = New List(Of Individual)
    ''' <summary>
    ''' Starts empty, so UpdateSelectedFamily can query it even when no class was loaded.
    ''' </summary>
    Private m_NutritionEducationClassAttendees As List(Of NutritionEducationClassAttendee) = New List(Of NutritionEducationClassAttendee)
    ''' <summary>
    ''' Starts as an empty topic and is replaced in the constructor before any row is built.
    ''' </summary>
    Private m_WicCategoryList As NutritionEducationTopic = New NutritionEducationTopic
    Private m_SelectedFamilyAttendees As List(Of NutritionEducationClassAttendee)

    Private m_SelectedPrepareFamilyFoodInstruments As PrepareFamilyFoodInstruments
    Private m_PrepareFamilyFoodInstrumentsList As ThreadSafeObservableCollection(Of PrepareFamilyFoodInstruments)

    ''' <summary>
    ''' Starts False; the ShowPopup setter detaches the row-level handlers whenever False is
    ''' assigned.
    ''' </summary>
    Private m_ShowPopup As Boolean = False

    Private m_TitleName As String


    Private m_WicCategoriesName As String
    Private m_WICID As String

#End Region

End Class
