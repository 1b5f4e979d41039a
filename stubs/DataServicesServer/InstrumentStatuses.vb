''' <summary>
''' Stand-in for the join of the state database that reads each food instrument with its creation status: on every
''' answer of an operation, each food instrument in it (the answer itself, an item of it or a record's, at any depth)
''' carries the FICreationStatus row of its ctFICreationStatusID.
''' </summary>
Friend Class InstrumentStatuses
    Implements Description.IOperationBehavior, Dispatcher.IOperationInvoker

    ''' <summary>The operation's own invoker, which this one runs first.</summary>
    Private m_Invoker As Dispatcher.IOperationInvoker

    Public Sub ApplyDispatchBehavior(Operation As Description.OperationDescription, Dispatch As Dispatcher.DispatchOperation) Implements Description.IOperationBehavior.ApplyDispatchBehavior
        m_Invoker = Dispatch.Invoker
        Dispatch.Invoker = Me
    End Sub

    Public Sub AddBindingParameters(Operation As Description.OperationDescription, Parameters As Channels.BindingParameterCollection) Implements Description.IOperationBehavior.AddBindingParameters
    End Sub

    Public Sub ApplyClientBehavior(Operation As Description.OperationDescription, Client As Dispatcher.ClientOperation) Implements Description.IOperationBehavior.ApplyClientBehavior
    End Sub

    Public Sub Validate(Operation As Description.OperationDescription) Implements Description.IOperationBehavior.Validate
    End Sub

    Public Function AllocateInputs() As Object() Implements Dispatcher.IOperationInvoker.AllocateInputs
        Return m_Invoker.AllocateInputs()
    End Function

    Public Function Invoke(Instance As Object, Inputs() As Object, ByRef Outputs() As Object) As Object Implements Dispatcher.IOperationInvoker.Invoke
        Dim answer = m_Invoker.Invoke(Instance, Inputs, Outputs)
        Dim seen As New Runtime.Serialization.ObjectIDGenerator
        GiveStatuses(answer, seen)
        GiveStatuses(Outputs, seen)
        Return answer
    End Function

    Public Function InvokeBegin(Instance As Object, Inputs() As Object, Callback As AsyncCallback, State As Object) As IAsyncResult Implements Dispatcher.IOperationInvoker.InvokeBegin
        Return m_Invoker.InvokeBegin(Instance, Inputs, Callback, State)
    End Function

    Public Function InvokeEnd(Instance As Object, ByRef Outputs() As Object, Result As IAsyncResult) As Object Implements Dispatcher.IOperationInvoker.InvokeEnd
        Return m_Invoker.InvokeEnd(Instance, Outputs, Result)
    End Function

    Public ReadOnly Property IsSynchronous As Boolean Implements Dispatcher.IOperationInvoker.IsSynchronous
        Get
            Return m_Invoker.IsSynchronous
        End Get
    End Property

    ''' <summary>Gives the instruments in the value their status: the value's items and the model records' properties, each object once.</summary>
    Private Shared Sub GiveStatuses(Value As Object, Seen As Runtime.Serialization.ObjectIDGenerator)
        If Value Is Nothing OrElse Value.GetType().IsValueType OrElse TypeOf Value Is String OrElse TypeOf Value Is Byte() Then Return
        Dim first As Boolean
        Seen.GetId(Value, first)
        If Not first Then Return
        If TypeOf Value Is FoodInstrument Then
            Dim instrument = DirectCast(Value, FoodInstrument)
            instrument.FICreationStatus = LookupTable(Of Lookup.FICreationStatus).Find(instrument.ctFICreationStatusID)
        ElseIf TypeOf Value Is IEnumerable Then
            For Each item In DirectCast(Value, IEnumerable)
                GiveStatuses(item, Seen)
            Next
        ElseIf Value.GetType().Assembly Is GetType(FoodInstrument).Assembly Then
            For Each member In Value.GetType().GetProperties().Where(Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso Not p.PropertyType.IsValueType)
                GiveStatuses(member.GetValue(Value), Seen)
            Next
        End If
    End Sub

End Class
