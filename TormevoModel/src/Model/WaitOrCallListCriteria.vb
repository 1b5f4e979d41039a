Namespace Tormevo.Model
    ''' <summary>
    ''' Wait Or Call List Criteria record, as the view models read it.
    ''' </summary>
    Public Class WaitOrCallListCriteria
    End Class
End Namespace
