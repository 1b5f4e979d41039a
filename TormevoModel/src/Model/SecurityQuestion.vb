Namespace Tormevo.Model
    ''' <summary>
    ''' Security Question record, as the view models read it.
    ''' </summary>
    Public Class SecurityQuestion
        Inherits ModelBase

        Public Property Question As String
    End Class
End Namespace
