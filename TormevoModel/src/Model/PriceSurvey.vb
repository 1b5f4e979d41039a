Namespace Tormevo.Model
    ''' <summary>
    ''' Price Survey record, as the view models read it.
    ''' </summary>
    Public Class PriceSurvey
        Inherits ModelBase

        Public Property PriceSurveyUpcs As List(Of PriceSurveyUpc)
        Public Property PriceSurveyStatusID As Integer
        Public Property VendorID As Integer
        Public Property SurveyDate As Date
        Public Property EffectiveDate As Date
        Public Property ExpirationDate As Date
        Public Property PriceSurveyStatus As Lookup.PriceSurveyStatus
        Public Property UploadFilename As String
        Public Property IsVendorSubmitted As Boolean
    End Class
End Namespace
