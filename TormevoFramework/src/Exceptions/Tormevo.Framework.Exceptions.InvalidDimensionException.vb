Namespace Exceptions
''' <summary>
''' Exception to throw when and invalid or improperly rounded value is encountered.
''' </summary>
<Serializable()>
Public Class InvalidDimensionException
    Inherits Exception
#Region "Constructors"
    ''' <summary>
    ''' Creates a new instance of InvalidDimensionException
    ''' </summary>
    Public Sub New()
        MyBase.New("An invalid or improperly rounded dimension (lenght or weight) value was provided.")
    End Sub
    ''' <summary>
    ''' Creates a new instance of InvalidDimensionException
    ''' </summary>
    ''' <param name="Message">A custom message</param>
    Public Sub New(Message As String)
        MyBase.New(Message)
    End Sub
    ''' <summary>
    ''' Creates a new instance of InvalidDimensionException
    ''' </summary>
    ''' <param name="Message">A custom message</param>
    ''' <param name="InnerException">An inner exception or Nothing</param>
    Public Sub New(Message As String, InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
#End Region
End Class
End Namespace
