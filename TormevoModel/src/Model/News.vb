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
        ''' <summary>
        ''' A plain Date, so an unset value is Date.MinValue rather than Nothing.
        ''' </summary>
        Public Property ExpirationDate As Date
        Public Property EffectiveDate As Date
        ''' <summary>
        ''' The scope IDs are nullable here, but the list queries below take plain Integers, so
        ''' callers must pick a value (such as 0) for each unused level.
        ''' </summary>
        Public Property StateID As Integer?
        Public Property ClinicID As Integer?
        Public Property LAID As Integer?
        ''' <summary>
        ''' Shared and keyed by ID alone, so no loaded News object is needed. It returns the Boolean
        ''' from the common data service.
        ''' </summary>
        Public Shared Function DeleteNewsbyId(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataService().DeleteNewsbyId(ID)
        End Function

        Public Shared Function GetNewsbyId(NewsId As Integer) As News
            Return DataServicesFactory.GetCommonDataService().GetNewsbyId(NewsId)
        End Function

        ''' <summary>
        ''' Dashboard, unexpired and all-news lists take the same three scope IDs. This class
        ''' filters nothing itself, and each list is exactly what the service returns.
        ''' </summary>
        Public Shared Function GetDashboardNewsList(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)
            Return DataServicesFactory.GetCommonDataService().GetDashboardNewsList(StateID, LAID, ClinicID)
        End Function

        Public Shared Function GetAllUnexpiredNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)
            Return DataServicesFactory.GetCommonDataService().GetAllUnexpiredNews(StateID, LAID, ClinicID)
        End Function

        Public Shared Function GetAllNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)
            Return DataServicesFactory.GetCommonDataService().GetAllNews(StateID, LAID, ClinicID)
        End Function

        ''' <summary>
        ''' Overwrites ID with the value SaveNews returns, so after the call this object carries the
        ''' stored record's ID.
        ''' </summary>
        Public Sub Save()
            ID = DataServicesFactory.GetCommonDataService().SaveNews(Me)
        End Sub
    End Class
End Namespace
