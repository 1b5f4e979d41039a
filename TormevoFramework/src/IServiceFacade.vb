''' <summary>
''' Contract for calling a service of type T with a result, with credentials and a result, or
''' one-way.
''' </summary>
Public Interface IServiceFacade

    Function CallWithReturn(Of T, TResult)(ByVal func As Func(Of T, TResult)) As TResult

    Function CallWithReturnUsingCredentials(Of T, TResult)(ByVal func As Func(Of T, TResult),
                                                           ByVal username As String,
                                                           ByVal password As String) As TResult

    Sub CallOneWay(Of T)(ByVal action As Action(Of T))

End Interface
