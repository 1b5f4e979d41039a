Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Education level lookup item.
    ''' </summary>
    Public Class EducationLevel
        Inherits LookupBase

    End Class

End Namespace
