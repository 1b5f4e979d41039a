' Backs a sample page whose bindable properties exercise UI controls: time and date pickers,
' multi-select lists, alert and audit panels, message boxes, status messages and validated text,
' check, radio, combo and list inputs. Each full property stores its backing field and then raises
' a change notification under a name constant, and the validated setters first clear, then may
' re-add, errors for that same name through the base class. The constructor fills the drink lists
' and builds the alert and audit models before any binding reads them. Command properties wrap
' handlers in RelayCommand; those handlers either block the calling thread or hand delegates to
' the base class's asynchronous helpers, which sleep, stamp times into properties and report back
' by raising notifications.
Imports System.Text
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model

Public Class StyleSamplePage
    Inherits ViewModelBase

    ' Example class showing how properties should be written for an item.

    Private Const ValidTestFieldName As String = "ValidTest"
    Private Const MinimumDateTimeFieldName As String = "MinimumDateTime"
    Private Const MaximumDateTimeFieldName As String = "MaximumDateTime"
    Private Const BeginRangeDateTimeFieldName As String = "BeginRangeDateTime"
    Private Const EndRangeDateTimeFieldName As String = "EndRangeDateTime"
    Private Const MinimumTimeSpanFieldName As String = "MinimumTimeSpan"
    Private Const SmallTimeIncrementFieldName As String = "SmallTimeIncrement"
    Private Const LargeTimeIncrementFieldName As String = "LargeTimeIncrement"
    Private Const ShowHeadersFieldName As String = "ShowHeaders"
    Private Const ShowSliderFieldName As String = "ShowSlider"
    Private Const ShowPopupIconFieldName As String = "ShowPopupIcon"
    Private Const SingleTimeDurationFieldName As String = "SingleTimeDuration"
    Private Const StartTimeFieldName As String = "StartTime"
    Private Const DatePickerTestFieldName As String = "DatePickerTest"
    Private Const TextBoxTestFieldName As String = "TextBoxTest"
    Private Const Prop1FieldName As String = "Prop1"
    Private Const Prop2FieldName As String = "Prop2"
    Private Const Prop3FieldName As String = "Prop3"
    Private Const ExceptionMessageFieldName As String = "ExceptionMessage"
    Private Const Prop1LoadingFieldName As String = "Prop1Loading"
    Private Const Prop2LoadingFieldName As String = "Prop2Loading"
    Private Const Prop3LoadingFieldName As String = "Prop3Loading"
    Private Const AlertsVMFieldName As String = "AlertsVM"
    Private Const AvailableDrinkListFieldName As String = "AvailableDrinkList"
    Private Const SelectedDrinkListFieldName As String = "SelectedDrinkList"


    ''' <summary>
    ''' Field initializers have already run when this body starts, so the time range fields already
    ''' hold their defaults. The two drink lists go through their setters, so both raise
    ''' notifications, and the selected list's setter also validates.
    ''' </summary>
    Sub New()

        Me.PageTitle = "Style Sample Page!!!"

        ' Initialize the available lists.
        Me.AvailableDrinkList = LoadMultiSelectionTopicsAndMaterials()


        ' test to ensure that the adding to the list shows up on the screen.
        Me.SelectedDrinkList = New ObservableCollection(Of Object)

        ' Set defa
        Me.ThrowException1 = False
        Me.ThrowException2 = False
        Me.ThrowException3 = False

        ' Both helpers write their results into members read by the view, so they must run before
        ' the page is shown for the alert and audit panels to start filled.
        populatealerts()
        populateauditfields()

        ' Writes the field directly, so no notification is raised; False is also the Boolean
        ' default, so the visible state does not change.
        Me.m_IsRequiredField = False


    End Sub

#Region "UI Windows"
    Public Property SingleTimeDuration As TimeDuration
        Get
            Return Me.m_SingleTimeDuration
        End Get
        Set(value As TimeDuration)
            Me.m_SingleTimeDuration = value
            RaisePropertyChanged(SingleTimeDurationFieldName)
        End Set
    End Property
    ''' <summary>
    ''' Built from a start time eight hours after CurrentDayMinimumTime and a one-hour TimeSpan. If
    ''' that helper returns midnight, the start is 08:00.
    ''' </summary>
    Private m_SingleTimeDuration As TimeDuration = New TimeDuration(TimeHelper.CurrentDayMinimumTime().AddHours(8), New TimeSpan(1, 0, 0))

    Public Property ShowHeaders As Boolean
        Get
            Return Me.m_ShowHeaders
        End Get
        Set(value As Boolean)
            Me.m_ShowHeaders = value
            RaisePropertyChanged(ShowHeadersFieldName)
        End Set
    End Property
    Private m_ShowHeaders As Boolean = True

    Public Property ShowSlider As Boolean
        Get
            Return Me.m_ShowSlider
        End Get
        Set(value As Boolean)
            Me.m_ShowSlider = value
            RaisePropertyChanged(ShowSliderFieldName)
        End Set
    End Property
    Private m_ShowSlider As Boolean = False


    Public Property ShowPopupIcon As Boolean
        Get
            Return Me.m_ShowPopupIcon
        End Get
        Set(value As Boolean)
            Me.m_ShowPopupIcon = value
            RaisePropertyChanged(ShowPopupIconFieldName)
        End Set
    End Property
    Private m_ShowPopupIcon As Boolean = True


    Public Property MinimumDateTime As DateTime
        Get
            Return Me.m_MinimumDateTime
        End Get
        Set(value As DateTime)
            Me.m_MinimumDateTime = value
            RaisePropertyChanged(MinimumDateTimeFieldName)
        End Set
    End Property
    ''' <summary>
    ''' The lower and upper bounds both come from TimeHelper for the current day, and the range
    ''' fields below are derived from the lower one.
    ''' </summary>
    Private m_MinimumDateTime As DateTime = TimeHelper.CurrentDayMinimumTime()

    Public Property MaximumDateTime As DateTime
        Get
            Return Me.m_MaximumDateTime
        End Get
        Set(value As DateTime)
            Me.m_MaximumDateTime = value
            RaisePropertyChanged(MaximumDateTimeFieldName)
        End Set
    End Property
    Private m_MaximumDateTime As DateTime = TimeHelper.CurrentDayMaximumTime()


    Public Property BeginRangeDateTime As DateTime
        Get
            Return Me.m_BeginRangeDateTime
        End Get
        Set(value As DateTime)
            Me.m_BeginRangeDateTime = value
            RaisePropertyChanged(BeginRangeDateTimeFieldName)
        End Set

    End Property
    ''' <summary>
    ''' Field initializers run in declaration order, so m_MinimumDateTime, declared above, is
    ''' already set when this line runs. Moving this line above it would add hours to an unset
    ''' DateTime. With a midnight minimum, the range begins at 07:00.
    ''' </summary>
    Private m_BeginRangeDateTime As DateTime = Me.m_MinimumDateTime.AddHours(7)


    Public Property EndRangeDateTime As DateTime
        Get
            Return Me.m_EndRangeDateTime
        End Get
        Set(value As DateTime)
            Me.m_EndRangeDateTime = value
            RaisePropertyChanged(EndRangeDateTimeFieldName)
        End Set
    End Property
    ''' <summary>
    ''' Same base as the begin value, so with a midnight minimum the range ends at 17:00, ten hours
    ''' after it begins.
    ''' </summary>
    Private m_EndRangeDateTime As DateTime = Me.m_MinimumDateTime.AddHours(17)


    Public Property MinimumTimeSpan As TimeSpan
        Get
            Return Me.m_MinimumTimeSpan
        End Get
        Set(value As TimeSpan)
            Me.m_MinimumTimeSpan = value
            RaisePropertyChanged(MinimumTimeSpanFieldName)
        End Set
    End Property
    ''' <summary>
    ''' Fifteen minutes, the same as the small step below.
    ''' </summary>
    Private m_MinimumTimeSpan As TimeSpan = New TimeSpan(0, 15, 0)

    Public Property SmallTimeIncrement As TimeSpan
        Get
            Return Me.m_SmallTimeIncrement
        End Get
        Set(value As TimeSpan)
            Me.m_SmallTimeIncrement = value
            RaisePropertyChanged(SmallTimeIncrementFieldName)
        End Set
    End Property
    Private m_SmallTimeIncrement As TimeSpan = New TimeSpan(0, 15, 0)

    Public Property LargeTimeIncrement As TimeSpan
        Get
            Return Me.m_LargeTimeIncrement
        End Get
        Set(value As TimeSpan)
            Me.m_LargeTimeIncrement = value
            RaisePropertyChanged(LargeTimeIncrementFieldName)
        End Set
    End Property
    ''' <summary>
    ''' One hour, four times the fifteen-minute small increment.
    ''' </summary>
    Private m_LargeTimeIncrement As TimeSpan = New TimeSpan(1, 0, 0)
#End Region

    ' add in asynchronous loading capabilities to test data loading with animated icon.
    Public Property StartTime() As String
    ''' <summary>
    ''' These auto-properties raise no notification of their own, so the code that writes them calls
    ''' RaisePropertyChanged itself after the assignment.
    ''' </summary>
    Public Property Prop1() As String
    Public Property Prop2() As String
    Public Property Prop3() As String
    Public Property ThrowException1() As Boolean
    Public Property ThrowException2() As Boolean
    Public Property ThrowException3() As Boolean
    Public Property ExceptionMessage() As String

    ''' <summary>
    ''' Unlike Prop1, this flag notifies on every set, so a bound busy icon can show when GetProp1
    ''' starts and hide when it finishes.
    ''' </summary>
    Public Property Prop1Loading() As Boolean
        Set(value As Boolean)
            Me.m_Prop1Loading = value
            RaisePropertyChanged(Prop1LoadingFieldName)
        End Set
        Get
            Return Me.m_Prop1Loading
        End Get
    End Property
    Private m_Prop1Loading As Boolean = False

    Public Property Prop2Loading() As Boolean
        Set(value As Boolean)
            Me.m_Prop2Loading = value
            RaisePropertyChanged(Prop2LoadingFieldName)
        End Set
        Get
            Return Me.m_Prop2Loading
        End Get
    End Property
    Private m_Prop2Loading As Boolean = False

    Public Property Prop3Loading() As Boolean
        Set(value As Boolean)
            Me.m_Prop3Loading = value
            RaisePropertyChanged(Prop3LoadingFieldName)
        End Set
        Get
            Return Me.m_Prop3Loading
        End Get
    End Property
    Private m_Prop3Loading As Boolean = False


    ''' <summary>
    ''' Sets the loading flag, waits three seconds, stamps Prop1 with the current time, and only
    ''' then clears the flag and notifies. StateInformation carries the ThrowException1 value that
    ''' OnClick boxed into the tuple.
    ''' </summary>
    Private Sub GetProp1(StateInformation As Object)
        Me.Prop1Loading = True

        ' Add in time delay here
        System.Threading.Thread.Sleep(3000)
        Me.Prop1 = TormevoDateTime.Now.ToLongTimeString()

        ' If converts the boxed Object to Boolean. When it is True, the throw skips the rest:
        ' Prop1 already holds the new time, but Prop1Loading stays True and no Prop1 notification
        ' is raised.
        If StateInformation Then
            Throw New Exception("Exception thrown in GetProp1")
        End If

        Me.Prop1Loading = False
        RaisePropertyChanged(Prop1FieldName)

    End Sub

    ''' <summary>
    ''' Same steps as GetProp1 with a six-second delay, three seconds longer, so the times stamped
    ''' by the three methods differ when they start together.
    ''' </summary>
    Private Sub GetProp2(StateInformation As Object)
        Me.Prop2Loading = True

        ' Add in time delay here
        System.Threading.Thread.Sleep(6000)
        Me.Prop2 = TormevoDateTime.Now.ToLongTimeString()

        If StateInformation Then
            Throw New Exception("Exception thrown in GetProp2")
        End If

        Me.Prop2Loading = False
        RaisePropertyChanged(Prop2FieldName)
    End Sub

    ''' <summary>
    ''' Same steps again with a nine-second delay. The Prop3Loading flag and Prop3 notification
    ''' follow the same rule on a thrown exception.
    ''' </summary>
    Private Sub GetProp3(StateInformation As Object)
        Me.Prop3Loading = True

        ' ADd in time delay here
        System.Threading.Thread.Sleep(9000)
        Me.Prop3 = TormevoDateTime.Now.ToLongTimeString()

        If StateInformation Then
            Throw New Exception("Exception thrown in GetProp3")
        End If


        Me.Prop3Loading = False
        RaisePropertyChanged(Prop3FieldName)
    End Sub

    ''' <summary>
    ''' Each read of the property builds a new RelayCommand around OnClick, so bindings never share
    ''' a command instance.
    ''' </summary>
    Public ReadOnly Property ClickCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnClick)
        End Get
    End Property

    ''' <summary>
    ''' The three ThrowException flags are read and boxed when the click happens, so changing a flag
    ''' afterwards does not affect tasks already handed off. Pairing each Get method with its flag
    ''' lets the page test a loader that fails.
    ''' </summary>
    Protected Overridable Sub OnClick(param As Object)

        ' Add in calls to perform actions asynchronously (in parallel).
        StartAsynchronousTasks(New Tuple(Of Action(Of Object), Object)() {
                New Tuple(Of Action(Of Object), Object)(AddressOf GetProp1, Me.ThrowException1),
                New Tuple(Of Action(Of Object), Object)(AddressOf GetProp2, Me.ThrowException2),
                New Tuple(Of Action(Of Object), Object)(AddressOf GetProp3, Me.ThrowException3)
        })

        ' added in to make sure the above for the check of time is not affected.
        Me.StartTime = TormevoDateTime.Now.ToLongTimeString()
        RaisePropertyChanged(StartTimeFieldName)

    End Sub

    Public ReadOnly Property LockUICommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnLockUI)
        End Get
    End Property

    ''' <summary>
    ''' The sleep runs in the handler body, so it blocks for thirty seconds whatever thread executes
    ''' the command.
    ''' </summary>
    Protected Overridable Sub OnLockUI(param As Object)

        ' Hang this command to lock the UI down to test the busy indicator.
        System.Threading.Thread.Sleep(30000)

    End Sub

    Public ReadOnly Property AsyncLockUICommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnAsyncLockUI)
        End Get
    End Property

    ''' <summary>
    ''' Holds for the same thirty seconds, but the sleep is inside a delegate given to
    ''' StartAsynchronousTasks rather than in the handler body.
    ''' </summary>
    Protected Overridable Sub OnAsyncLockUI(param As Object)

        ' Hang this command to lock the UI down to test the busy indicator.
        Me.StartAsynchronousTasks(New Action() {
            Sub()
                System.Threading.Thread.Sleep(30000)
            End Sub
        })

    End Sub


    ''' <summary>
    ''' ExceptionHandler
    ''' </summary>
    Private Sub CatchException(Exceptions As List(Of Exception))

        ' Log exception error stacktrace and general handler.
        Dim Sb As New StringBuilder(2000)
        ' Each exception in the list is written with its whole InnerException chain, numbered by
        ' depth. For example, one exception with one inner exception gives LEVEL #1 for the outer
        ' and LEVEL #2 for the inner, each followed by its stack trace and a dashed separator.
        For Each Exc As Exception In Exceptions

            Dim excp As Exception = Exc
            ' The depth counter restarts at 1 for every exception in the list, so numbering does
            ' not run on from one list entry to the next.
            Dim i As Integer = 1
            While Not (excp Is Nothing)
                Sb.Append($"EXCEPTION LEVEL #{i}:")
                Sb.AppendLine(excp.Message)
                Sb.Append("STACK TRACE: ")
                Sb.AppendLine(excp.StackTrace)
                Sb.AppendLine("------------------------------------------------------------------------------------------------")

                ' increment to next one.
                excp = excp.InnerException

                ' debug counter
                i += 1

            End While

        Next


        ' Now set the property so that it can be logged.
        Me.ExceptionMessage = Sb.ToString
        ' ExceptionMessage is an auto-property, so the notification has to be raised here. An
        ' empty list gives an empty string, which still replaces any earlier text.
        RaisePropertyChanged(ExceptionMessageFieldName)

    End Sub

    ''' <summary>
    ''' Public ValidTest property
    ''' </summary>
    Public Property ValidTest As String
        Get
            Return Me.m_ValidTest
        End Get
        Set(value As String)
            ' get rid of any errors.
            Me.ClearValidationErrors(ValidTestFieldName)

            ' Now process the findings.
            If String.IsNullOrEmpty(value) Then
                ' Both Nothing and "" trigger the error; a string of spaces passes, because
                ' IsNullOrEmpty does not trim.
                Me.AddValidationError(ValidTestFieldName, "Stop...Hammer Time!", MessageType.Erratum)
            End If

            ' The value is stored even when invalid, so the error only marks the input and does
            ' not reject it.
            Me.m_ValidTest = value
            RaisePropertyChanged(ValidTestFieldName)
        End Set
    End Property
    Private m_ValidTest As String


    ''' <summary>
    ''' Read-only for the view; only populatealerts assigns it, writing the backing field directly.
    ''' </summary>
    Public ReadOnly Property AlertsVM As Alerts
        Get
            Return m_AlertsVM
        End Get
    End Property
    Private m_AlertsVM As Alerts

    ''' <summary>
    ''' The backing field is named m_DrinkList rather than after the property; the notification
    ''' still uses the property name.
    ''' </summary>
    Public Property AvailableDrinkList As ObservableCollection(Of Object)
        Get
            Return Me.m_DrinkList
        End Get
        Set(value As ObservableCollection(Of Object))
            Me.m_DrinkList = value
            RaisePropertyChanged(AvailableDrinkListFieldName)
        End Set
    End Property
    Private m_DrinkList As ObservableCollection(Of Object)

    Public Property SelectedDrinkList As ObservableCollection(Of Object)
        Get
            Return Me.m_SelectedDrinkList
        End Get
        Set(value As ObservableCollection(Of Object))
            ' The field is set before validation runs. value must not be Nothing, because Count is
            ' read without a null check.
            Me.m_SelectedDrinkList = value
            Me.ClearValidationErrors(SelectedDrinkListFieldName)

            ' Set error message.
            If value.Count = 0 Then
                Me.AddValidationError(SelectedDrinkListFieldName, StringTable.Participant.ValidationErrorMessages.FirstName.InvalidFormat, MessageType.Erratum)
            End If

            RaisePropertyChanged(SelectedDrinkListFieldName)
        End Set
    End Property
    Private m_SelectedDrinkList As ObservableCollection(Of Object)

    ''' <summary>
    ''' Auto-property without notification; populateauditfields fills it during construction, before
    ''' the view reads it.
    ''' </summary>
    Public Property AuditDetailsVM As AuditDetails

    Public Property TextBoxTest As String
        Get
            Return Me.m_TextBoxTest
        End Get
        Set(value As String)
            Me.m_TextBoxTest = value
            Me.ClearValidationErrors(TextBoxTestFieldName)

            ' Or evaluates both sides, and VB's string = treats Nothing as equal to String.Empty,
            ' so Nothing and "" both record the error without raising a null exception.
            If value Is Nothing Or value = String.Empty Then
                Me.AddValidationError(TextBoxTestFieldName, StringTable.Participant.ValidationErrorMessages.BreastFeedingPeerCounseling.SaveSuccess, MessageType.Erratum)
            End If

            RaisePropertyChanged(TextBoxTestFieldName)
        End Set
    End Property
    Private m_TextBoxTest As String

    Public Property DatePickerTest As Nullable(Of Date)
        Get
            Return Me.m_DatePickerTest
        End Get
        Set(value As Nullable(Of Date))
            Me.m_DatePickerTest = value
            RaisePropertyChanged(DatePickerTestFieldName)
        End Set
    End Property
    Private m_DatePickerTest As Nullable(Of Date)

    Public Property TypeAheadComboTest As String
        Get
            Return Me.m_TypeAheadComboTest
        End Get
        Set(value As String)
            Me.m_TypeAheadComboTest = value
            Me.ClearValidationErrors(TypeAheadComboTestFieldName)

            ' Same test as TextBoxTest: Nothing and "" record the error, and any other text clears
            ' it.
            If value Is Nothing Or value = String.Empty Then
                Me.AddValidationError(TypeAheadComboTestFieldName, StringTable.Participant.ValidationErrorMessages.BreastFeedingPeerCounseling.ErrorOnSave, MessageType.Erratum)
            End If

            RaisePropertyChanged(TypeAheadComboTestFieldName)
        End Set
    End Property
    Private m_TypeAheadComboTest As String
    Private Const TypeAheadComboTestFieldName As String = "TypeAheadComboTest"

    Public Property CheckBoxTest As Boolean
        Get
            Return Me.m_CheckBoxTest
        End Get
        Set(value As Boolean)
            Me.m_CheckBoxTest = value
            Me.ClearValidationErrors(CheckBoxTestFieldName)

            ' Checking the box records an error; unchecking clears it, because the error list was
            ' emptied just above.
            If value = True Then
                Me.AddValidationError(CheckBoxTestFieldName, StringTable.Participant.ValidationErrorMessages.ConsentDate.Required, MessageType.Erratum)
            End If

            RaisePropertyChanged(CheckBoxTestFieldName)
        End Set
    End Property
    Private m_CheckBoxTest As Boolean
    Private Const CheckBoxTestFieldName As String = "CheckBoxTest"

    Public Property RadioButtonTest As Boolean
        Get
            Return Me.m_RadioButtonTest
        End Get
        Set(value As Boolean)
            Me.m_RadioButtonTest = value
            Me.ClearValidationErrors(RadioButtonTestFieldName)

            ' Both comparisons test the same thing, so the error is recorded exactly when the
            ' value is True.
            If value = True Or value = True Then
                Me.AddValidationError(RadioButtonTestFieldName, StringTable.Participant.ValidationErrorMessages.BreastFeedingPeerCounseling.SelectedHistoryRequired, MessageType.Erratum)
            End If

            RaisePropertyChanged(RadioButtonTestFieldName)
        End Set
    End Property
    Private m_RadioButtonTest As Boolean
    Private Const RadioButtonTestFieldName As String = "RadioButtonTest"

    Public Property ComboBoxTest As String
        Get
            Return Me.m_ComboBoxTest
        End Get
        Set(value As String)
            Me.m_ComboBoxTest = value
            Me.ClearValidationErrors(ComboBoxTestFieldName)

            ' OrElse stops before Length when value is Nothing, so no exception. The error is
            ' recorded for Nothing and for any non-empty text: "Tea" fails, and only "" passes.
            If value Is Nothing OrElse value.Length > 0 Then
                Me.AddValidationError(ComboBoxTestFieldName, StringTable.Participant.ValidationErrorMessages.BreastFeedingPeerCounseling.ContactTypeRequired, MessageType.Erratum)
            End If

            RaisePropertyChanged(ComboBoxTestFieldName)
        End Set
    End Property
    Private m_ComboBoxTest As String
    Private Const ComboBoxTestFieldName As String = "ComboBoxTest"

    Public Property ListBoxTest As String
        Get
            Return Me.m_ListBoxTest
        End Get
        Set(value As String)
            Me.m_ListBoxTest = value
            Me.ClearValidationErrors(ListBoxTestFieldName)

            ' There is no condition: every assignment, whatever the value, records this error
            ' right after the clear above.
            Me.AddValidationError(ListBoxTestFieldName, StringTable.Participant.ValidationErrorMessages.FosterCareEntryDate.NotValidWithBirthDate, MessageType.Erratum)

            RaisePropertyChanged(ListBoxTestFieldName)
        End Set
    End Property
    Private m_ListBoxTest As String
    Private Const ListBoxTestFieldName As String = "ListBoxTest"

    ''' <summary>
    ''' Plain notifying flag; the constructor writes its field directly, so that first write raises
    ''' nothing.
    ''' </summary>
    Public Property IsRequiredField As Boolean
        Get
            Return Me.m_IsRequiredField
        End Get
        Set(value As Boolean)
            Me.m_IsRequiredField = value
            RaisePropertyChanged(IsRequiredFieldFieldName)
        End Set
    End Property
    Private m_IsRequiredField As Boolean
    Private Const IsRequiredFieldFieldName As String = "IsRequiredField"

    ' Load the multiselection lists with all of the values.
    Private Function LoadMultiSelectionTopicsAndMaterials() As ObservableCollection(Of Object)

        ' Get the list of all items.
        Dim TopicList As ObservableCollection(Of Object) = New ObservableCollection(Of Object)

        ' Each configured topic becomes a new Lookup.BreastfeedingTopic built from the configured
        ' one, and the list keeps configuration order. An empty configuration gives an empty list.
        For Each ConfiguredTopic As Model.Lookup.BreastfeedingTopic In Model.Configuration.Current.BreastfeedingTopics
            TopicList.Add(New Lookup.BreastfeedingTopic(ConfiguredTopic))
        Next

        Return TopicList

    End Function

    ''' <summary>
    ''' Builds a fresh collection of seven fixed drink names on each call, so callers never share
    ''' one instance.
    ''' </summary>
    Private Function LoadListBoxData() As ObservableCollection(Of Object)
        Dim s As New ObservableCollection(Of Object)

        s.Add("Coffee")
        s.Add("Tea")
        s.Add("Orange Juice")
        s.Add("Milk")
        s.Add("Mango Shake")
        s.Add("Iced Tea")
        s.Add("Soda")

        Return s

    End Function

    Private Sub populatealerts()

        ' Every alert runs from today through twenty days later by DateAdd with a day interval;
        ' starting on the 1st, the end date is the 21st. Some titles repeat on purpose of the
        ' sample data, and all six share one text.
        Dim para1 As New Model.AlertFamily With {.Title = "Proof of Income Required", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}
        Dim para2 As New Model.AlertFamily With {.Title = "No Valid Food Prescription", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}
        Dim para3 As New Model.AlertFamily With {.Title = "Johnny needs height/weight and/or blood completedRequired", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}
        Dim para4 As New Model.AlertFamily With {.Title = "Johnny needs height/weight and/or blood completedRequired", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}
        Dim para5 As New Model.AlertFamily With {.Title = "Proof of Income Required", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}
        Dim para6 As New Model.AlertFamily With {.Title = "Proof of Income Required", .Text = "Participant has a risk factor that indicates they are Presumptively Eligible.  Please, review the Height/Weight/Blood information for the Participant.", .StartDate = Today.Date, .EndDate = DateAdd(DateInterval.Day, 20, Today.Date)}

        ' Order of the adds is the order the Alerts model receives.
        Dim AlertCollection As New List(Of Alert)
        With AlertCollection
            .Add(New Alert(para1))
            .Add(New Alert(para2))
            .Add(New Alert(para3))
            .Add(New Alert(para4))
            .Add(New Alert(para5))
            .Add(New Alert(para6))
        End With

        ' The property is read-only and this writes its field, so the notification has to be
        ' raised by hand for a bound panel to pick up the new model.
        Me.m_AlertsVM = New Alerts(AlertCollection)
        RaisePropertyChanged(AlertsVMFieldName)

    End Sub


    Private Sub populateauditfields()

        ' Fixed user IDs 1 and 10 mark creator and last editor as different users. The two dates
        ' read the clock separately, so they may differ slightly.
        Me.AuditDetailsVM = New AuditDetails
        With Me.AuditDetailsVM
            .CreatedDate = TormevoDateTime.Now
            .CreatedByAppUserID = 1
            .LastModifiedDate = TormevoDateTime.Now
            .LastModifiedByAppUserID = 10
        End With
    End Sub

#Region "MessalgeBoxCommand for testing purposes"

    Public Property MessageBoxClickedText As String
        Get
            Return Me.m_MessageBoxClickedText
        End Get
        Set(value As String)
            Me.m_MessageBoxClickedText = value
            RaisePropertyChanged(MessageBoxClickedTextFieldName)
        End Set
    End Property
    Private m_MessageBoxClickedText As String
    Private Const MessageBoxClickedTextFieldName As String = "MessageBoxClickedText"

    Public ReadOnly Property MessageBoxCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnMessageBox)
        End Get
    End Property

    ''' <summary>
    ''' Shows a Yes/No/Cancel question and passes OnMessageBoxClosed as the callback that receives
    ''' which button was pressed.
    ''' </summary>
    Private Sub OnMessageBox(e As Object)
        ShowMessageBox("Test messagebox Question!!!!!" & vbCrLf & "another line...",
                       "My msg Question",
                       MessageBoxButton.YesNoCancel,
                       MessageBoxImage.Question,
                       AddressOf OnMessageBoxClosed,
                       False)

    End Sub

    Private Sub OnMessageBoxClosed(e As MessageBoxButtonPressedEventArgs)
        ' Shows the pressed button and the local time, for example "Yes 3:15:42 PM". This uses
        ' Now rather than TormevoDateTime.Now.
        Me.MessageBoxClickedText = e.Result.ToString & " " & Now.ToLongTimeString

    End Sub
#End Region

#Region "MessageStatus Messge Testing Functionality"

    ''' <summary>
    ''' Counts posts for the life of the page and is never reset, so each message text is distinct.
    ''' </summary>
    Private m_counter As Integer = 0

    Public ReadOnly Property PostStatusMessageCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPostStatusMessageCommand)
        End Get
    End Property

    Private Sub OnPostStatusMessageCommand(Path As Object)

        ' Incremented before the text is built, so the first message ends in 1.
        m_counter += 1

        Dim args As New Events.StatusMessageEventArgs(String.Format("I am a new message of the new type status {0}", m_counter.ToString), Events.StatusMessageTypeEnum.Informational)

        ' Published through the shared event aggregator; this page only sends, and whatever
        ' subscribes to ShowStatusMessageBoxEvent shows it.
        EventAggregatorService.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(args)

    End Sub

#End Region

#Region "Test Threading"
    ''' <summary>
    ''' The setter below raises no notification, so every writer calls RaisePropertyChanged with
    ''' ThreadMessageFieldName itself.
    ''' </summary>
    Private m_ThreadMessage As String = "Yo, ready for testing"
    Public Property ThreadMessage As String
        Get
            Return Me.m_ThreadMessage
        End Get
        Set(value As String)
            Me.m_ThreadMessage = value
        End Set
    End Property
    Private Const ThreadMessageFieldName As String = "ThreadMessage"
    ''' <summary>
    ''' Guards every append; ReadOnly keeps the lock object from being swapped while a task holds
    ''' it.
    ''' </summary>
    Private ReadOnly m_ThreadMessageLock As New Object

    ''' <summary>
    ''' The lock makes the read-concatenate-write one step, so two tasks appending at once cannot
    ''' drop each other's text. The direct set in the command runs before any task starts, which is
    ''' why it needs no lock.
    ''' </summary>
    Private Sub AppendThreadMessage(text As String)
        SyncLock m_ThreadMessageLock
            Me.m_ThreadMessage &= text
        End SyncLock
    End Sub

    ''' <summary>
    ''' ThreadTest Command. Runs the asynchronous threading tests.
    ''' </summary>
    Public ReadOnly Property ThreadTestCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnThreadTestCommand)
        End Get
    End Property

    ''' <summary>
    ''' Runs three phases, one per base-class helper. Each writes a Begin line, hands over two
    ''' delegates where the second sleeps five seconds, then writes an End line. The order of the
    ''' End line against the task lines in ThreadMessage shows whether the helper returned before or
    ''' after its delegates ran.
    ''' </summary>
    Private Sub OnThreadTestCommand(Path As Object)

        ' here we are going to write a test of both types of asynchronous coding.
        ' first, we will test the general asynchronous command first.
        ' 1 - First, write a message to the screen that we are starting the test.
        ' 2 - we will start the asynchronous call here, and start a long running task
        ' to which the pass should end up being different than the fail.
        ' Finally we will add in a write task after the calls to verify that the action that
        ' calls the code does not post anything.
        ' 2 - write the return message.

        Me.ThreadMessage = $"1 - Begin StartAsynchronousTasksAndWait test {TormevoDateTime.Now.ToString}{vbCrLf}"
        ' The set above did not notify, so this raise makes the reset text visible.
        RaisePropertyChanged(ThreadMessageFieldName)

        ' Phase 1: the task 2 line carries a timestamp about five seconds after task 1's, which
        ' shows when the sleep ended compared with the End line below.
        StartAsynchronousTasksAndWait(New Action() {
            Sub()
                AppendThreadMessage($"1 - StartAsynchronousTasksAndWait thread test parallel task 1 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub,
            Sub()
                System.Threading.Thread.Sleep(5000)
                AppendThreadMessage($"1 - StartAsynchronousTasksAndWait thread test parallel task 2 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub
        })
        ' Written once the helper call returns, so its place in the text marks when control came
        ' back to this method.
        AppendThreadMessage($"1 - End StartAsynchronousTasksAndWait thread test, and exiting {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)

        ' No notification follows the separator; it shows up with the next raise, in the Begin
        ' line of phase 2.
        AppendThreadMessage($"****************************************** {vbCrLf}")

        ' StartAsynchronousTasks test.
        AppendThreadMessage($"2 - Begin StartAsynchronousTasks thread test {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)
        ' Phase 2 uses the same two delegates as phase 1, so any difference in ordering comes from
        ' the helper alone.
        StartAsynchronousTasks(New Action() {
            Sub()
                AppendThreadMessage($"2 - StartAsynchronousTasks thread test parallel task 1 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub,
            Sub()
                System.Threading.Thread.Sleep(5000)
                AppendThreadMessage($"2 - StartAsynchronousTasks thread test parallel task 2 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub
        })
        AppendThreadMessage($"2 - StartAsynchronousTasks End thread test, and exiting {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)

        ' Now we will end the call, and we should see the message in the calling method return and the return message to appear.
        ' Since the code in StartAsynchronousTasksWithCallBack is executed first and we don't care what is happening in StartAsynchronousTasksWithCallBack
        ' message will post, and the return message should post.
        AppendThreadMessage($"****************************************** {vbCrLf}")

        ' StartAsynchronousTasksWithCallBack test.
        AppendThreadMessage($"3 - Begin StartAsynchronousTasksWithCallBack thread test {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)
        ' Phase 3 adds AsyncInitCompleteCallBack, whose line records when the helper reported
        ' completion relative to the End line below.
        StartAsynchronousTasksWithCallBack(New Action() {
            Sub()
                AppendThreadMessage($"3 - StartAsynchronousTasksWithCallBack thread test parallel task 1 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub,
            Sub()
                System.Threading.Thread.Sleep(5000)
                AppendThreadMessage($"3 - StartAsynchronousTasksWithCallBack thread test parallel task 2 {TormevoDateTime.Now.ToString}{vbCrLf}")
                RaisePropertyChanged(ThreadMessageFieldName)
            End Sub
        }, AddressOf AsyncInitCompleteCallBack)
        ' Now we will end the call, and we should see the message in the calling method return and the return message to appear.
        ' Since the code in StartAsynchronousTasksWithCallBack is executed first and we don't care what is happening in StartAsynchronousTasksWithCallBack
        ' message will post, and the return message should post.
        AppendThreadMessage($"3 - StartAsynchronousTasksWithCallBack End thread test, and exiting {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)

    End Sub

    ' Just a place holder to serve as the call back for the last part of testing.
    Private Sub AsyncInitCompleteCallBack()
        ' Appends through the lock like the task lines, so a callback running while a task still
        ' writes does not lose text.
        AppendThreadMessage($"3 - StartAsynchronousTasksWithCallBack Call Back Function Called {TormevoDateTime.Now.ToString}{vbCrLf}")
        RaisePropertyChanged(ThreadMessageFieldName)
    End Sub

#End Region


End Class
