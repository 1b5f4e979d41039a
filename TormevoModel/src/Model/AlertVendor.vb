Namespace Tormevo.Model

    ''' <summary>
    ''' Alert vendor record, as the view models read it.
    ''' </summary>
    Public Class AlertVendor
        Inherits ModelBase

        Public Property EndDate As Date
        Public Property IsActive As Boolean
        Public Property IsDismissed As Boolean
        Public Property StartDate As Date?
        Public Property Text As String
        Public Property Title As String
        Public Property VendorID As Integer

    End Class

End Namespace
