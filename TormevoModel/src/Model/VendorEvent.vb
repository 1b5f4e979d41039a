Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Event record, as the view models read it.
    ''' </summary>
    Public Class VendorEvent
        Inherits ModelBase

        Public Property EventDate As Date
        Public Property EventType As Lookup.EventType
        Public Property LongDescription As String
        Public Property EventTypeString As String
        Public Property ShortDescription As String
        Public Property Status As String
    End Class
End Namespace
