Namespace Tormevo.Model.Lookup

    ''' <summary>
    ''' Compliance buy assessment lookup item.
    ''' </summary>
    Public Class ComplianceBuyAssessment
        Inherits LookupBase

    End Class

End Namespace
