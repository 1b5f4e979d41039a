Namespace Exceptions
''' <summary>
''' An exception thrown when a connection is accidentally orphaned
''' </summary>
<Serializable()>
Public Class OrphanedConnectionException
    Inherits Exception
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of OrphanedConnectionException
    ''' </summary>
    Public Sub New()
        MyBase.New("A connection was explicitly opened but was not closed prior to object destruction.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of OrphanedConnectionException
    ''' </summary>
    ''' <param name="Message">A custom exception message to user</param>
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    ''' <summary>
    ''' Creates a new instance of OrphanedConnectionException
    ''' </summary>
    ''' <param name="Message">A custom exception message to user</param>
    ''' <param name="InnerException">An inner exception or Nothing</param>
    Public Sub New(ByVal Message As String, InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
#End Region
End Class
End Namespace
