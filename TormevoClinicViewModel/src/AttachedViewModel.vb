' Wraps a single associated object of type T as a view model. It relays property-change
' notifications between that object and itself, and folds the object's own validation errors into
' this view model's validation state. AddHandlers subscribes to the associated object's
' PropertyChanged (when it implements INotifyPropertyChanged) and to this instance's own
' PropertyChanged. Each handler detaches both subscriptions while it runs and reattaches them in a
' Finally block, so notifications raised during handling do not re-enter. Derived classes
' customise behaviour through the Overridable hooks OnAssociatedPropertyChanged,
' OnModelPropertyChanged, OnPropertyChanged and OnValidate, which do nothing here.
Imports System.ComponentModel
Imports System.Reflection

Public Class AttachedViewModel(Of T)
    Inherits ViewModelBase

    Private m_AssociatedObject As T

    ''' <summary>
    ''' Keyed by property name. Each value holds the distinct messages for that key, their
    ''' MessageType, and a Boolean that this class always sets to False.
    ''' </summary>
    Private m_AssociatedValidationErrors As Dictionary(Of String, Tuple(Of List(Of String), MessageType, Boolean))

    ' The desired read only state of this ViewModel
    Private m_DesiredReadOnly As Boolean

    Public Sub New(ByVal AssociatedObject As T, ByVal IsReadOnly As Boolean?)
        MyBase.New()

        m_AssociatedObject = AssociatedObject
        ' A Nothing IsReadOnly defaults to True, so the view model starts read-only unless False
        ' is passed explicitly.
        m_DesiredReadOnly = If(IsReadOnly, True)

        AddHandlers()
    End Sub

    Public Property AssociatedObject As T
        Get
            Return m_AssociatedObject
        End Get
        Set(ByVal value As T)
            ' Handlers are detached from the old object before the swap and attached to the new
            ' one, so only the current object notifies this instance. An equal value changes
            ' nothing.
            If Not Object.Equals(m_AssociatedObject, value) Then
                RemoveHandlers()
                m_AssociatedObject = value
                AddHandlers()
                RaisePropertyChanged("AssociatedObject")
            End If
        End Set
    End Property

    Public ReadOnly Property AssociatedValidationErrors As Dictionary(Of String, Tuple(Of List(Of String), MessageType, Boolean))
        Get
            ' The same dictionary instance is cleared and rebuilt on every read, so a reference
            ' kept from an earlier read sees the new contents.
            If m_AssociatedValidationErrors Is Nothing Then
                m_AssociatedValidationErrors = New Dictionary(Of String, Tuple(Of List(Of String), MessageType, Boolean))()
            Else
                m_AssociatedValidationErrors.Clear()
            End If

            ' Reflection uses the static type T, not the runtime type, and looks for a public
            ' instance property named ValidationErrors. If T has no such property, or its value is
            ' not a List(Of Tuple(Of String, String, Boolean)), the result is empty.
            Dim objectType = GetType(T)
            Dim propInfo = objectType.GetProperty("ValidationErrors", BindingFlags.Instance Or _
                                                                    BindingFlags.Public Or _
                                                                    BindingFlags.GetProperty)
            Dim associatedErrors As List(Of Tuple(Of String, String, Boolean))
            If propInfo IsNot Nothing Then
                associatedErrors = TryCast(propInfo.GetValue(Me.AssociatedObject, Nothing), List(Of Tuple(Of String, String, Boolean)))
                If associatedErrors IsNot Nothing Then
                    ' Each tuple is read as (message, key, isWarning). Repeated keys collect
                    ' distinct messages, but the MessageType comes from the first tuple seen for
                    ' the key. For example, an error followed by a warning for the same key stays
                    ' an Erratum.
                    For Each asocItem As Tuple(Of String, String, Boolean) In associatedErrors
                        If m_AssociatedValidationErrors.ContainsKey(asocItem.Item2) Then
                            Dim associatedMessageComponent = m_AssociatedValidationErrors.Item(asocItem.Item2)
                            If Not associatedMessageComponent.Item1.Contains(asocItem.Item1) Then
                                associatedMessageComponent.Item1.Add(asocItem.Item1)
                            End If
                        ElseIf asocItem.Item3 Then
                            m_AssociatedValidationErrors.Add(asocItem.Item2, New Tuple(Of List(Of String), MessageType, Boolean)(New List(Of String) From {asocItem.Item1}, MessageType.Warning, False))
                        Else
                            m_AssociatedValidationErrors.Add(asocItem.Item2, New Tuple(Of List(Of String), MessageType, Boolean)(New List(Of String) From {asocItem.Item1}, MessageType.Erratum, False))
                        End If
                    Next
                End If
            End If
            Return m_AssociatedValidationErrors
        End Get
    End Property

    Public ReadOnly Property PageIsEnabled As Boolean
        Get
            Return Not PageIsReadOnly
        End Get
    End Property

    Public Overrides Property PageIsReadOnly As Boolean
        Get
            ' The desired read-only flag wins: while it is True the page stays read-only whatever
            ' the base value is set to.
            Return m_DesiredReadOnly OrElse MyBase.PageIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            MyBase.PageIsReadOnly = value
            ' PageIsEnabled is derived from this property, so its change is raised here as well.
            RaisePropertyChanged("PageIsEnabled")
        End Set
    End Property


    Protected Overridable Function GetMessageString(ByVal KeyName As String) As String
        Throw New ArgumentException(New ArgumentException().Message, KeyName)
    End Function

    Protected Overridable Function IsValidationErrorsMergeRequired(ByVal e As PropertyChangedEventArgs) As Boolean
        Return [String].Equals(e.PropertyName, "ValidationErrors")
    End Function

    Protected Sub AssociatedPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Try
            ' Detaching first means property changes raised by the hooks below do not re-enter
            ' this handler or ModelPropertyChanged.
            RemoveHandlers()

            ' The null or empty check matters for overrides of IsValidationErrorsMergeRequired;
            ' the default version only matches a change named ValidationErrors.
            If IsValidationErrorsMergeRequired(e) AndAlso Not [String].IsNullOrEmpty(e.PropertyName) Then
                MergeAssociatedValidationErrors()
            End If

            OnAssociatedPropertyChanged(e)

            ' The associated object's change is passed to the same OnPropertyChanged hook that
            ' ModelPropertyChanged calls, so derived classes can handle both sources in one place.
            OnPropertyChanged(e)

        Finally
            AddHandlers()
        End Try
    End Sub

    Protected Overridable Sub OnAssociatedPropertyChanged(ByVal e As PropertyChangedEventArgs)
    End Sub

    Protected Sub ModelPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Try
            RemoveHandlers()

            OnModelPropertyChanged(e)

            OnPropertyChanged(e)

        Finally
            AddHandlers()
        End Try
    End Sub

    Protected Overridable Sub AddHandlers()
        If TypeOf m_AssociatedObject Is INotifyPropertyChanged Then
            Dim notifiedAssociation = CType(CObj(m_AssociatedObject), INotifyPropertyChanged)
            AddHandler notifiedAssociation.PropertyChanged, AddressOf AssociatedPropertyChanged
        End If
        ' Subscribing to its own PropertyChanged routes every RaisePropertyChanged on this
        ' instance through ModelPropertyChanged.
        AddHandler PropertyChanged, AddressOf ModelPropertyChanged
    End Sub

    Protected Overridable Sub RemoveHandlers()
        RemoveHandler PropertyChanged, AddressOf ModelPropertyChanged
        If TypeOf m_AssociatedObject Is INotifyPropertyChanged Then
            Dim notifiedAssociation = CType(CObj(m_AssociatedObject), INotifyPropertyChanged)
            RemoveHandler notifiedAssociation.PropertyChanged, AddressOf AssociatedPropertyChanged
        End If
    End Sub

    Protected Overridable Sub OnModelPropertyChanged(ByVal e As PropertyChangedEventArgs)
    End Sub
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
    End Sub

    Private Sub MergeAssociatedValidationErrors()
        For Each errorMsg In Me.AssociatedValidationErrors
            For Each msgComponent In errorMsg.Value.Item1
                ' AddValidationError receives the message, the key and the severity for each
                ' stored message.
                AddValidationError(msgComponent, errorMsg.Key, errorMsg.Value.Item2)
            Next
        Next
    End Sub
    Public Overridable Function Validate() As Boolean
        ' The summary is hidden before validating, even when the page is disabled.
        Me.IsValidationErrorSummaryVisible = False
        ' A read-only page always validates as True and keeps whatever errors it already had.
        If Me.PageIsEnabled Then
            ' Clear out the current error list.
            ClearAllValidationErrors()

            ' Check for ModelValidation
            OnValidate()

            ' merge the associated objects error (if there are any)
            MergeAssociatedValidationErrors()

            ' The result is valid only when neither OnValidate nor the associated object's errors
            ' added anything.
            Return Me.ValidationErrors.Count = 0
        Else
            Return True
        End If
    End Function
    Protected Overridable Sub OnValidate()

    End Sub

End Class
