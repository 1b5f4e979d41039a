Namespace Tormevo.Model
    ''' <summary>
    ''' One vendor training event as a vendor's training schedule lists it.
    ''' </summary>
    Public Class VendorTrainingEventDisplay
        Inherits ModelBase

        Public Property Title As String
        Public Property Description As String
        Public Property LocationText As String
        Public Property ScheduledDate As Date
        Public Property ScheduledStartTime As TimeSpan
        Public Property ScheduledEndTime As TimeSpan
        ''' <summary>Whether the vendor has attended it (set once the event took place).</summary>
        Public Property Attended As Boolean
    End Class
End Namespace
