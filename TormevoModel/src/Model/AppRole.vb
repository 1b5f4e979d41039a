Namespace Tormevo.Model

    ''' <summary>
    ''' App role record, as the view models read it.
    ''' </summary>
    Public Class AppRole
        Inherits ModelBase

        Public Property IsActive As Boolean
        Public Property IsStateRole As Boolean
        Public Property Name As String

    End Class

End Namespace
