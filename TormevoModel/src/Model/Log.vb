Namespace Tormevo.Model

    ''' <summary>
    ''' A kept log entry (an exception or research log): its title, notes and the log object it
    ''' was made from, binary-serialized.
    ''' </summary>
    Public Class Log
        Inherits ModelBase

        ''' <summary>The key the log is searched by (the research search ID it was written under).</summary>
        Public Property SearchID As String
        Public Property Title As String
        Public Property Notes As String
        ''' <summary>The binary-serialized Logging.LogBase the entry was made from; Nothing when none was kept.</summary>
        Public Property SerializedContent As Byte()

    End Class

End Namespace
