Namespace Tormevo.Logging
    ''' <summary>
    ''' Common part of the log entries; research screens deserialize a saved entry back to it.
    ''' </summary>
    <Serializable>
    Public Class LogBase
        Implements ILogBase

        Public Property Title As String Implements ILogBase.Title
        Public Property Notes As String
        Public Property SerializedContent As Byte()
    End Class
End Namespace
