Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Child certification age category lookup item.
    ''' </summary>
    Public Class ChildCertificationAgeCategory
        Inherits LookupBase

    End Class

End Namespace
