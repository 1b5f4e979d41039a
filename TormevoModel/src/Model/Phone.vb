Namespace Tormevo.Model
    ''' <summary>
    ''' Phone record, as the view models read it.
    ''' </summary>
    Public Class Phone
        Public Property Number As String
        Public Property IsPrimary As Boolean
        Public Property IsSMS As Boolean?
        Public Property Type As String
        Public Property CellPhoneCarrier As Lookup.CellPhoneCarrier
        Public Property IsDoNotCall As Boolean
        Public Property IsAutoDial As Boolean
    End Class
End Namespace
