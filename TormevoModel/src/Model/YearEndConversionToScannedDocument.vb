Namespace Tormevo.Model
    ''' <summary>
    ''' A document scanned for a year-end conversion (back spend or forward spend).
    ''' </summary>
    Public Class YearEndConversionToScannedDocument
        Inherits ScannedDocument

        ''' <summary>The conversion the document belongs to.</summary>
        Public Property YearEndConversionID As Integer
    End Class
End Namespace
