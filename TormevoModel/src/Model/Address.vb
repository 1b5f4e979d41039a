Namespace Tormevo.Model

    ''' <summary>
    ''' Address record, as the view models read it.
    ''' </summary>
    Public Class Address
        Inherits ModelBase

        Public Property City As String
        Public Property State As Lookup.State
        Public Property StreetAddress1 As String
        Public Property StreetAddress2 As String
        Public Property ZipCode As String

    End Class

End Namespace
