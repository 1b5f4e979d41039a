Namespace Tormevo.Model
    ''' <summary>
    ''' News record, as the view models read it.
    ''' </summary>
    Public Class News
        Inherits ModelBase

        Public Property Title As String
        Public Property ExternalLink As String
        Public Property PriorityID As Integer
        Public Property NewsArticle As String
        Public Property ExpirationDate As Date
        Public Property EffectiveDate As Date
        Public Property StateID As Integer?
        Public Property ClinicID As Integer?
        Public Property LAID As Integer?
        Public Shared Function DeleteNewsbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataService().DeleteNewsbyId(ID)
        End Function

        Public Shared Function GetNewsbyId(NewsId As Integer) As Object
            Return DataServicesFactory.GetCommonDataService().GetNewsbyId(NewsId)
        End Function
    End Class
End Namespace
