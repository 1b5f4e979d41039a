''' <summary>
''' Contract for handling an exception, a message, or both; both are optional.
''' </summary>
Public Interface IExceptionHandler

    Sub HandleException(Optional ex As Exception = Nothing, Optional message As String = Nothing)

End Interface
