''' <summary>
''' Holds the bindable state of a single reusable message box: text, title, which buttons and icon
''' to show, whether the X button shows, and whether it is open. Show first clears the previous
''' state, including every AButtonPressed subscriber and the passed parameter. It then sets the
''' flags for the requested button layout and icon, subscribes the optional callback and opens the
''' popup. Each button command closes the popup and raises AButtonPressed with its result and the
''' stored parameter, packaged in MessageBoxButtonPressedEventArgs. ButtonPressed wraps such a
''' result so callbacks can compare answers by value.
''' </summary>
Public Class MessageBoxVM
    Inherits NotifyPropertyChangedBase


    ''' <summary>
    ''' Signature of the Show callback; it receives the pressed button's result and the parameter
    ''' given to Show.
    ''' </summary>
    Public Delegate Sub AButtonPressedEventHandler(ByVal e As MessageBoxButtonPressedEventArgs)
    ''' <summary>
    ''' Subscribers stay attached until the next Show, whose reset removes all of them, whoever
    ''' added them.
    ''' </summary>
    Public Event AButtonPressed As AButtonPressedEventHandler

#Region "Property Backers"
    Private m_MessageText As String

    Private m_MessageBoxTitle As String

    Private m_UseButtonOk As Boolean

    Private m_UseButtonContinue As Boolean

    Private m_UseButtonClose As Boolean

    Private m_UseButtonCancel As Boolean


    Private m_UseButtonIgnore As Boolean

    Private m_UseButtonYes As Boolean
    Private m_UseButtonNo As Boolean

    Private m_UseIconError As Boolean

    Private m_UseIconExclamation As Boolean

    Private m_UseIconInformation As Boolean

    Private m_UseIconQuestion As Boolean

    ''' <summary>
    ''' Value handed back in every event args. It is set only by the six-argument Show and cleared
    ''' by ResetProperties.
    ''' </summary>
    Private m_PassedParameter As Object

    ''' <summary>
    ''' Set by Show according to the button layout; ResetProperties does not touch it.
    ''' </summary>
    Private m_IsXButtonVisible As Boolean

    ''' <summary>
    ''' Neither Show nor ResetProperties sets it, so it keeps whatever a caller last assigned across
    ''' shows.
    ''' </summary>
    Private m_IsApplicationModal As Boolean
#End Region


#Region "Properties"
    ''' <summary>
    ''' ResetProperties leaves text and title alone, but Show overwrites both right after the reset.
    ''' </summary>
    Public Property MessageText As String
        Get
            Return m_MessageText
        End Get

        Set(value As String)
            m_MessageText = value
            RaisePropertyChanged("MessageText")
        End Set
    End Property

    Public Property MessageBoxTitle As String
        Get
            Return m_MessageBoxTitle
        End Get

        Set(value As String)
            m_MessageBoxTitle = value
            RaisePropertyChanged("MessageBoxTitle")
        End Set
    End Property

    ''' <summary>
    ''' The UseButton and UseIcon flags are changed here only by Show and ResetProperties. Each
    ''' setter raises a notification even when the value is unchanged.
    ''' </summary>
    Public Property UseButtonOk As Boolean
        Get
            Return m_UseButtonOk
        End Get
        Set(value As Boolean)
            m_UseButtonOk = value
            RaisePropertyChanged("UseButtonOk")
        End Set
    End Property

    Public Property UseButtonContinue As Boolean
        Get
            Return m_UseButtonContinue
        End Get
        Set(value As Boolean)
            m_UseButtonContinue = value
            RaisePropertyChanged("UseButtonContinue")
        End Set
    End Property

    Public Property UseButtonClose As Boolean
        Get
            Return m_UseButtonClose
        End Get
        Set(value As Boolean)
            m_UseButtonClose = value
            RaisePropertyChanged("UseButtonClose")
        End Set
    End Property

    Public Property UseButtonCancel As Boolean
        Get
            Return m_UseButtonCancel
        End Get
        Set(value As Boolean)
            m_UseButtonCancel = value
            RaisePropertyChanged("UseButtonCancel")
        End Set
    End Property


    Public Property UseButtonIgnore As Boolean
        Get
            Return m_UseButtonIgnore
        End Get
        Set(value As Boolean)
            m_UseButtonIgnore = value
            RaisePropertyChanged("UseButtonIgnore")
        End Set
    End Property

    Public Property UseButtonYes As Boolean
        Get
            Return m_UseButtonYes
        End Get
        Set(value As Boolean)
            m_UseButtonYes = value
            RaisePropertyChanged("UseButtonYes")
        End Set
    End Property

    Public Property UseButtonNo As Boolean
        Get
            Return m_UseButtonNo
        End Get
        Set(value As Boolean)
            m_UseButtonNo = value
            RaisePropertyChanged("UseButtonNo")
        End Set
    End Property

    Public Property UseIconError As Boolean
        Get
            Return m_UseIconError
        End Get
        Set(value As Boolean)
            m_UseIconError = value
            RaisePropertyChanged("UseIconError")
        End Set
    End Property

    Public Property UseIconExclamation As Boolean
        Get
            Return m_UseIconExclamation
        End Get
        Set(value As Boolean)
            m_UseIconExclamation = value
            RaisePropertyChanged("UseIconExclamation")
        End Set
    End Property

    Public Property UseIconInformation As Boolean
        Get
            Return m_UseIconInformation
        End Get
        Set(value As Boolean)
            m_UseIconInformation = value
            RaisePropertyChanged("UseIconInformation")
        End Set
    End Property

    Public Property UseIconQuestion As Boolean
        Get
            Return m_UseIconQuestion
        End Get
        Set(value As Boolean)
            m_UseIconQuestion = value
            RaisePropertyChanged("UseIconQuestion")
        End Set
    End Property
    Public Property IsApplicationModal As Boolean
        Get
            Return m_IsApplicationModal
        End Get
        Set(value As Boolean)
            m_IsApplicationModal = value
            RaisePropertyChanged("IsApplicationModal")
        End Set
    End Property


    Public Property IsXButtonVisible As Boolean
        Get
            Return m_IsXButtonVisible
        End Get
        Set(value As Boolean)
            m_IsXButtonVisible = value
            RaisePropertyChanged("IsXButtonVisible")
        End Set
    End Property

    ''' <summary>
    ''' Opened last by Show, and closed by every button handler before AButtonPressed is raised.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property


#End Region 'Properties


    ''' <summary>
    ''' Always reports False, whatever was assigned; the assigned value only lands in m_PageIsDirty.
    ''' </summary>
    Public Property PageIsDirty As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            m_PageIsDirty = value
        End Set
    End Property

    Dim m_PageIsDirty As Boolean

    ''' <summary>
    ''' Like IsApplicationModal, neither Show nor ResetProperties changes it.
    ''' </summary>
    Public Property ResetFocusToDefaultElementOnClose As Boolean
        Get
            Return m_ResetFocusToDefaultElementOnClose
        End Get
        Set(value As Boolean)
            m_ResetFocusToDefaultElementOnClose = value
            RaisePropertyChanged("ResetFocusToDefaultElementOnClose")
        End Set
    End Property
    Private m_ResetFocusToDefaultElementOnClose As Boolean


#Region "Commands"
    ''' <summary>
    ''' Each command is rebuilt on every read and has no can-execute check, so every button's
    ''' command is always enabled. Which buttons appear is controlled only by the UseButton flags.
    ''' </summary>
    Public ReadOnly Property OkCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOk)
        End Get
    End Property

    Public ReadOnly Property ContinueCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnContinue)
        End Get
    End Property

    Public ReadOnly Property CloseCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnClose)
        End Get
    End Property

    Public ReadOnly Property CancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    Public ReadOnly Property IgnoreCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnIgnore)
        End Get
    End Property

    Public ReadOnly Property YesCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnYes)
        End Get
    End Property

    Public ReadOnly Property NoCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnNo)
        End Get
    End Property


    ''' <summary>
    ''' Bound to the X button; it reports a separate MessageBoxResult.X rather than the Cancel
    ''' button's result.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnXCloseButton)
        End Get
    End Property
#End Region 'Commands

#Region "Command Methods"

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Every handler closes the popup before raising the event. A callback that calls Show again
    ''' for a follow-up question therefore ends with the new box open.
    ''' </summary>
    Private Sub OnClose(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Close, m_PassedParameter))
    End Sub

    Private Sub OnOk(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Ok, m_PassedParameter))
    End Sub

    Private Sub OnContinue(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.ContinueResult, m_PassedParameter))
    End Sub

    Private Sub OnCancel(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Cancel, m_PassedParameter))
    End Sub

    Private Sub OnIgnore(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Ignore, m_PassedParameter))
    End Sub

    Private Sub OnYes(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.Yes, m_PassedParameter))
    End Sub
    Private Sub OnNo(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.No, m_PassedParameter))
    End Sub


    Private Sub OnXCloseButton(ByVal param As Object)
        ShowPopup = False
        RaiseEvent AButtonPressed(New MessageBoxButtonPressedEventArgs(MessageBoxResult.X, m_PassedParameter))
    End Sub


    ''' <summary>
    ''' Only flags that are currently True are set back, so notifications go out just for buttons
    ''' and icons that actually change. Setting AButtonPressedEvent, the event's backing field, to
    ''' Nothing drops every subscriber at once. That includes a callback from an earlier Show that
    ''' was never answered.
    ''' </summary>
    Private Sub ResetProperties()
        If m_UseButtonOk Then
            UseButtonOk = False
        End If
        If m_UseButtonContinue Then
            UseButtonContinue = False
        End If
        If m_UseButtonClose Then
            UseButtonClose = False
        End If
        If m_UseButtonCancel Then
            UseButtonCancel = False
        End If
        If m_UseButtonYes Then
            UseButtonYes = False
        End If
        If m_UseButtonNo Then
            UseButtonNo = False
        End If
        If m_UseButtonIgnore Then
            UseButtonIgnore = False
        End If
        If m_UseIconError Then
            UseIconError = False
        End If
        If m_UseIconExclamation Then
            UseIconExclamation = False
        End If
        If m_UseIconInformation Then
            UseIconInformation = False
        End If
        If m_UseIconQuestion Then
            UseIconQuestion = False
        End If
        m_PassedParameter = Nothing
        AButtonPressedEvent = Nothing
    End Sub


    ''' <summary>
    ''' Example: YesNoCancel with Exclamation leaves UseButtonYes, UseButtonNo, UseButtonCancel and
    ''' UseIconExclamation True and every other flag False. The X button is hidden, the callback is
    ''' the sole subscriber and the popup is open.
    ''' </summary>
    Public Sub Show(ByVal messageText As String, ByVal messageBoxTitle As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage, Optional ByVal callback As AButtonPressedEventHandler = Nothing)
        ResetProperties()
        Me.MessageText = messageText
        Me.MessageBoxTitle = messageBoxTitle
        ' Only the OK layout and the fallback show the X button, and both give a lone OK button
        ' for OK or any unlisted value. Close hides X even though its single button also dismisses
        ' the box.
        Select Case button
            Case MessageBoxButton.Close
                UseButtonClose = True
                IsXButtonVisible = False
            Case MessageBoxButton.OK
                UseButtonOk = True
                IsXButtonVisible = True
            Case MessageBoxButton.OkCancel
                UseButtonOk = True
                UseButtonCancel = True
                IsXButtonVisible = False

            Case MessageBoxButton.ContinueCancel
                UseButtonContinue = True
                UseButtonCancel = True
                IsXButtonVisible = False

            Case MessageBoxButton.YesNo
                UseButtonYes = True
                UseButtonNo = True
                IsXButtonVisible = False

            Case MessageBoxButton.YesNoCancel
                UseButtonYes = True
                UseButtonNo = True
                UseButtonCancel = True
                IsXButtonVisible = False

            Case MessageBoxButton.OkIgnore
                UseButtonOk = True
                UseButtonIgnore = True
                IsXButtonVisible = False
            Case Else
                UseButtonOk = True
                IsXButtonVisible = True
        End Select
        ' None, and any value not listed here, set no icon flag, so after the reset the box shows
        ' no icon.
        Select Case icon
            Case (MessageBoxImage.Error)
                UseIconError = True
            Case MessageBoxImage.Exclamation
                UseIconExclamation = True
            Case MessageBoxImage.Information
                UseIconInformation = True
            Case MessageBoxImage.None
            Case MessageBoxImage.Question
                UseIconQuestion = True
        End Select
        ' Without a callback, the event has no subscribers after the reset, so pressing a button
        ' only closes the box.
        If callback IsNot Nothing Then
            AddHandler AButtonPressed, callback
        End If
        ' Opening comes last so the view sees the complete text, buttons and icon when the popup
        ' appears.
        ShowPopup = True
    End Sub

    ''' <summary>
    ''' The parameter is stored after the five-argument Show because that call's reset clears
    ''' m_PassedParameter; storing it first would leave Nothing. For example, passing 7 makes every
    ''' button's event args carry PassedParameter 7.
    ''' </summary>
    Public Sub Show(ByVal messageText As String, ByVal messageBoxTitle As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage, ByVal passedParam As Object, ByVal callback As AButtonPressedEventHandler)
        Show(messageText, messageBoxTitle, button, icon, callback)
        m_PassedParameter = passedParam
    End Sub
#End Region 'Command Methods

    ''' <summary>
    ''' The button a save prompt was answered with, as a callback taking it reads it: YesSave is the
    ''' Yes button, CancelDoNotSave the No button, OK the OK button. A pressed-button event's
    ''' arguments convert to it, so such a callback can be passed as an AButtonPressedEventHandler.
    ''' </summary>
    Public NotInheritable Class ButtonPressed
        ''' <summary>
        ''' Immutable result of the wrapped button; all comparisons use only this value.
        ''' </summary>
        Private ReadOnly m_Result As MessageBoxResult

        Private Sub New(ByVal result As MessageBoxResult)
            m_Result = result
        End Sub

        ''' <summary>
        ''' Each read creates a new instance. Compare with = or &lt;&gt;, which compare results,
        ''' rather than Is, which compares references.
        ''' </summary>
        Public Shared ReadOnly Property OK As ButtonPressed
            Get
                Return New ButtonPressed(MessageBoxResult.Ok)
            End Get
        End Property

        Public Shared ReadOnly Property YesSave As ButtonPressed
            Get
                Return New ButtonPressed(MessageBoxResult.Yes)
            End Get
        End Property

        Public Shared ReadOnly Property CancelDoNotSave As ButtonPressed
            Get
                Return New ButtonPressed(MessageBoxResult.No)
            End Get
        End Property

        Public ReadOnly Property Result As MessageBoxResult
            Get
                Return m_Result
            End Get
        End Property

        ''' <summary>
        ''' Copies only Result; the event's passed parameter is not carried into the wrapper.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal e As MessageBoxButtonPressedEventArgs) As ButtonPressed
            Return New ButtonPressed(e.Result)
        End Operator

        ''' <summary>
        ''' Both operands must be non-Nothing, since each side's field is read directly; comparing
        ''' with Nothing throws.
        ''' </summary>
        Public Shared Operator =(ByVal left As ButtonPressed, ByVal right As ButtonPressed) As Boolean
            Return left.m_Result = right.m_Result
        End Operator

        Public Shared Operator <>(ByVal left As ButtonPressed, ByVal right As ButtonPressed) As Boolean
            Return left.m_Result <> right.m_Result
        End Operator
    End Class
End Class


''' <summary>
''' Arguments of AButtonPressed: the pressed button's result and the parameter given to Show, both
''' read-only once constructed.
''' </summary>
Public Class MessageBoxButtonPressedEventArgs
    Inherits System.EventArgs
    ''' <summary>
    ''' None applies only until a constructor runs; both constructors overwrite it.
    ''' </summary>
    Private m_Result As MessageBoxResult = MessageBoxResult.None
    Private m_PassedParameter As Object

#Region "Properties"
    Public ReadOnly Property Result As MessageBoxResult
        Get
            Return m_Result
        End Get
    End Property

    Public ReadOnly Property PassedParameter As Object
        Get
            Return m_PassedParameter
        End Get
    End Property
#End Region 'Properties


    ''' <summary>
    ''' One-argument form for results created outside the message box, such as the No result
    ''' EditDatesCommentGoalVM builds to cancel without prompting. PassedParameter stays Nothing.
    ''' </summary>
    Public Sub New(ByVal result As MessageBoxResult)
        m_Result = result
        m_PassedParameter = Nothing
    End Sub

    Public Sub New(ByVal result As MessageBoxResult, ByVal passedParam As Object)
        m_Result = result
        m_PassedParameter = passedParam
    End Sub
        ''' <summary>
        ''' Neither constructor assigns it, so it stays Nothing unless a caller sets it.
        ''' </summary>
        Public Property ButtonPressed As Object
End Class
