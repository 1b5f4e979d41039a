Namespace Tormevo.Model
    ''' <summary>
    ''' Pregnancy Scanned Document record, as the view models read it.
    ''' </summary>
    Public Class PregnancyScannedDocument
    End Class
End Namespace
