Namespace Exceptions
''' <summary>
''' Exception thrown when a transaction is started and not finished prior to object destruction
''' </summary>
<Serializable()>
Public Class OrphanedTransactionException
    Inherits Exception
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of OrphanedTransactionException
    ''' </summary>
    Public Sub New()
        MyBase.New("A transaction was started but was not committed nor rolled back prior to object destruction.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of OrphanedTransactionException
    ''' </summary>
    ''' <param name="Message">A custom exception message to user</param>
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    ''' <summary>
    ''' Creates a new instance of OrphanedTransactionException
    ''' </summary>
    ''' <param name="Message">A custom exception message to user</param>
    ''' <param name="InnerException">An inner exception or Nothing</param>
    Public Sub New(ByVal Message As String, InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
#End Region
End Class
End Namespace
