Namespace Tormevo.Model
    ''' <summary>
    ''' Template Applied Date record, as the view models read it.
    ''' </summary>
    Public Class TemplateAppliedDate
    End Class
End Namespace
