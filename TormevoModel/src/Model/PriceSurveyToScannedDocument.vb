Namespace Tormevo.Model
    ''' <summary>
    ''' A document scanned for a price survey.
    ''' </summary>
    Public Class PriceSurveyToScannedDocument
        Inherits ScannedDocument

        Public Property PriceSurveyID As Integer
    End Class
End Namespace
