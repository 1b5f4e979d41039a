Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the common data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CommonDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICommonDataService)
        Implements Model.ICommonDataService

        Public Sub New()
            MyBase.New("CommonService")
        End Sub

        Public Function GetAllCheckoutedClinicIDs() As String Implements Model.ICommonDataService.GetAllCheckoutedClinicIDs
            Return Service.GetAllCheckoutedClinicIDs()
        End Function

        Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements Model.ICommonDataService.IsServerAvailable
            Return Service.IsServerAvailable(Server, Port, Timeout)
        End Function

        Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements Model.ICommonDataService.ReadAllTextUpload
            Return Service.ReadAllTextUpload(FileName, FileStream, ErrorDescription)
        End Function

        Public Function GetStateAgencies() As List(Of Model.StateAgency) Implements Model.ICommonDataService.GetStateAgencies
            Return Service.GetStateAgencies()
        End Function

        Public Function GetPhalconMessages(MessageControlID As String) As List(Of Model.PhalconMessage) Implements Model.ICommonDataService.GetPhalconMessages
            Return Service.GetPhalconMessages(MessageControlID)
        End Function

        ' b2: call list criteria and counties
        Public Function GetCallListCriterias() As List(Of Model.CallListCriteria) Implements Model.ICommonDataService.GetCallListCriterias
            Return Service.GetCallListCriterias()
        End Function

        Public Function SaveCallListCriteria(Criteria As Model.CallListCriteria) As Integer Implements Model.ICommonDataService.SaveCallListCriteria
            Return Service.SaveCallListCriteria(Criteria)
        End Function

        Public Function GetCounties() As List(Of Model.County) Implements Model.ICommonDataService.GetCounties
            Return Service.GetCounties()
        End Function

        Public Function SaveCommentThread(CommentThread As Model.CommentThread) As Integer Implements Model.ICommonDataService.SaveCommentThread
            Return Service.SaveCommentThread(CommentThread)
        End Function

        Public Function SaveComments(Comments As List(Of Model.Comment)) As List(Of Integer) Implements Model.ICommonDataService.SaveComments
            Return Service.SaveComments(Comments)
        End Function

        Public Function GetComments(CommentThreadID As Integer) As List(Of Model.Comment) Implements Model.ICommonDataService.GetComments
            Return Service.GetComments(CommentThreadID)
        End Function

    End Class

End Namespace
