Namespace Tormevo.Model
    ''' <summary>
    ''' Template Applied Date record, as the view models read it.
    ''' </summary>
    Public Class TemplateAppliedDate
        ''' <summary>A day the template was applied to.</summary>
        Public Property AppliedDate As Date
    End Class
End Namespace
