Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Nutritional Education Refused Reason lookup value, as the view models read it.
    ''' </summary>
    Public Class NutritionalEducationRefusedReason
        Inherits LookupBase
    End Class
End Namespace
