Namespace Tormevo.Model.His
    ''' <summary>
    ''' generalphyassess record, as the view models read it.
    ''' </summary>
    Public Class generalphyassess
        Public Property assessmentdate As String
        Public Property height As String
        Public Property weight As String
        Public Property diastolicbp As String
        Public Property systolicp As String
        Public Property assessmentdatebp As String
    End Class
End Namespace
