Namespace Tormevo.Model
    ''' <summary>
    ''' Time Slot record, as the view models read it.
    ''' </summary>
    Public Class TimeSlot
        Inherits ModelBase

        Public Property EndTime As DateTime
        Public Property StartTime As DateTime
        Public Property Type As String
        Public Property Attendees As String
        Public Property Subject As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property PhoneNumber As String
        Public Property Address As Address
    End Class
End Namespace
