Namespace Tormevo.Model

    ''' <summary>
    ''' Services shared by every module: state agencies, checked-out clinics, server checks and
    ''' uploaded files.
    ''' </summary>
    <ServiceContract()>
    Public Interface ICommonDataService

        ''' <summary>The IDs of the checked-out clinics, comma-separated.</summary>
        <OperationContract()>
        Function GetAllCheckoutedClinicIDs() As String

        ''' <summary>True when the server can open a connection to Server:Port within Timeout milliseconds.</summary>
        <OperationContract()>
        Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean

        ''' <summary>Reads an uploaded text file into FileStream; on failure returns False with ErrorDescription set.</summary>
        <OperationContract()>
        Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean

        <OperationContract()>
        Function GetStateAgencies() As List(Of StateAgency)

        ''' <summary>The messages sent with the Phalcon request of that message control ID.</summary>
        <OperationContract()>
        Function GetPhalconMessages(MessageControlID As String) As List(Of PhalconMessage)


        ' b2: call list criteria and counties
        <OperationContract()>
        Function GetCallListCriterias() As List(Of CallListCriteria)

        <OperationContract()>
        Function SaveCallListCriteria(Criteria As CallListCriteria) As Integer

        <OperationContract()>
        Function GetCounties() As List(Of County)

        <OperationContract()>
        Function SaveCommentThread(CommentThread As CommentThread) As Integer

        ''' <summary>Saves the comments; returns their IDs in order.</summary>
        <OperationContract()>
        Function SaveComments(Comments As List(Of Comment)) As List(Of Integer)

        <OperationContract()>
        Function GetComments(CommentThreadID As Integer) As List(Of Comment)

    End Interface

End Namespace
