Namespace Tormevo.Model
    ''' <summary>
    ''' A document scanned for a sanction.
    ''' </summary>
    Public Class SanctionScannedDocument
        Inherits ScannedDocument

        Public Property SanctionID As Integer
    End Class
End Namespace
