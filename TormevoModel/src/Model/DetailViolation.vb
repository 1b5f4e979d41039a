Namespace Tormevo.Model

    ''' <summary>
    ''' Detail violation record, as the view models read it.
    ''' </summary>
    Public Class DetailViolation
        Inherits ModelBase

        Public Property ActionDate As String
        Public Property Actions As String
        Public Property Overturned As String
        Public Property Violation As String

    End Class

End Namespace
