Namespace Tormevo.Model
    ''' <summary>
    ''' Log Search Result record, as the view models read it.
    ''' </summary>
    Public Class LogSearchResult
        Inherits ModelBase

        ''' <summary>The search ID the log was written under.</summary>
        Public Property SearchID As String
        Public Property Title As String

        ''' <summary>
        ''' The logs written under that search ID (every log when it is empty) and created from
        ''' FromDate to ToDate, both days included.
        ''' </summary>
        Public Shared Function LogResearchSearch(SearchID As String, FromDate As Date, ToDate As Date) As List(Of LogSearchResult)
            Return DataServicesFactory.GetCommonDataservice().LogResearchSearch(SearchID, FromDate, ToDate)
        End Function

        ''' <summary>The whole log of that ID, with its serialized content.</summary>
        Public Shared Function GetResearchLog(ID As Integer) As Log
            Return DataServicesFactory.GetCommonDataservice().GetResearchLog(ID)
        End Function

    End Class
End Namespace
