Namespace Tormevo.Model
    ''' <summary>
    ''' A document scanned for a fund conversion.
    ''' </summary>
    Public Class FundConversionToScannedDocument
        Inherits ScannedDocument

        ''' <summary>The conversion the document belongs to.</summary>
        Public Property FundConversionID As Integer
    End Class
End Namespace
