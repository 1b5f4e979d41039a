Namespace Exceptions
''' <summary>
''' An exception raised when the position specified is to high or too low
''' </summary>
<Serializable()>
Public Class InvalidQueueLocationException
    Inherits Exception
    ''' <summary>
    ''' Creates a new instnace of the InvalidQueueLocationException
    ''' </summary>
    Public Sub New()
        MyBase.New("Specified queue does not exist.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of the InvalidQueueLocationException
    ''' </summary>
    ''' <param name="QueueLocation">Queue location specified that does not exist</param>
    Public Sub New(QueueLocation As String)
        MyBase.New("Specified queue ('" & QueueLocation & "') does not exist.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of the InvalidQueueLocationException
    ''' </summary>
    ''' <param name="QueueLocation">Queue location specified that does not exist</param>
    ''' <param name="InnerException">An inception exception</param>
    Public Sub New(QueueLocation As String, InnerException As Exception)
        MyBase.New("Specified queue ('" & QueueLocation & "') does not exist.", InnerException)
    End Sub
End Class
End Namespace
