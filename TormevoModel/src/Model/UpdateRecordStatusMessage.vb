Namespace Tormevo.Model
    ''' <summary>
    ''' The outcome of saving one record of a list: whether it saved, the ID it was stored under, and
    ''' the status message (and its details) to show when it did not.
    ''' </summary>
    Public Class UpdateRecordStatusMessage
        Public Property Success As Boolean
        Public Property RecordId As Integer
        Public Property StatusMessage As String
        Public Property StatusMessageDetails As String
    End Class
End Namespace
