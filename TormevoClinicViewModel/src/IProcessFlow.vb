''' <summary>
''' Interface that defines the API of a process flow
''' </summary>
Public Interface IProcessFlow
    ''' <summary>
    '''  Represents the common API for recreating appointments that happen in the middle of our process flows
    ''' </summary>
    ''' <param name="group">An instance of <see cref="Model.Lookup.BatchGroups">batch group</see> to perform the operation</param>
    ''' <param name="reloader">A delegate that will be used to recreate appointments</param>
    Sub RestartProcess(group As Model.Lookup.BatchGroups, reloader As ReinitializeProcessFlowDelegate)
End Interface

''' <summary>
''' Represents a delegate that will be used to recreate appointments
''' </summary>
Public Delegate Sub ReinitializeProcessFlowDelegate()
