Namespace Tormevo.Model

    ''' <summary>
    ''' FNS798 report: result passed between the view models and the data services.
    ''' </summary>
    Public Class FNS798Report

    End Class

End Namespace
