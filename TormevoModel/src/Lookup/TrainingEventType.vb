Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Training Event Type lookup value, as the view models read it.
    ''' </summary>
    Public Class TrainingEventType
        Inherits LookupBase
    End Class
End Namespace
