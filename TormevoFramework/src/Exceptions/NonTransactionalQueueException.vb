Namespace Exceptions
''' <summary>
''' An exception throw when the function/class can only work with transactional queues and a non-transactional queue was supplied to it
''' </summary>
<Serializable()>
Public Class NonTransactionalQueueException
    Inherits Exception
    ''' <summary>
    ''' Creates a new instance of the NonTransactionalQueueException
    ''' </summary>
    Public Sub New()
        MyBase.New("Specified queue does not support transactions.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of the NonTransactionalQueueException
    ''' </summary>
    ''' <param name="QueueLocation">The location of the error on the queue</param>
    Public Sub New(QueueLocation As String)
        MyBase.New("Specified queue ('" & QueueLocation & "') does not support transactions.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of the NonTransactionalQueueException
    ''' </summary>
    ''' <param name="QueueLocation">The location of the error on the queue</param>
    ''' <param name="InnerException">The inception exception</param>
    Public Sub New(QueueLocation As String, InnerException As Exception)
        MyBase.New("Specified queue ('" & QueueLocation & "') does not support transactions.", InnerException)
    End Sub
End Class
End Namespace
