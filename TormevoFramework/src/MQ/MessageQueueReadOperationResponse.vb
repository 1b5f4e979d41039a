Namespace MQ
''' <summary>
''' Represents the operation response class for MQ Read operations.
''' </summary>
''' <remarks></remarks>
Public Class MessageQueueReadOperationResponse
    ''' <summary>
    ''' Gets or sets the collection of error messages
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ErrorMessages As List(Of String)
    ''' <summary>
    ''' Gets or sets the collection of retrieved MQ messages
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MQMessages As List(Of String)
    ''' <summary>
    ''' Represents the MessageQueueReadOperationResponse class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Both lists start empty rather than Nothing, so callers can add and count at once. The
        ' setters can still assign Nothing.
        Me.ErrorMessages = New List(Of String)
        Me.MQMessages = New List(Of String)
    End Sub
End Class
End Namespace
