Namespace Tormevo.ProxyService

    ''' <summary>
    ''' Client side of the common data service: each call goes to the service over m_Svc.
    ''' </summary>
    Public Class CommonDataServiceWrapper
        Inherits DataServiceWrapperBase(Of Model.ICommonDataService)
        Implements Model.ICommonDataService

        ''' <summary>
        ''' Creates the wrapper by handing the fixed name "CommonService" to the base constructor.
        ''' The class declares no fields of its own, so every method below depends only on the
        ''' Service member it inherits from DataServiceWrapperBase, and nothing here is cached or
        ''' shared between calls.
        ''' </summary>
        Public Sub New()
            MyBase.New("CommonService")
        End Sub

        ''' <summary>
        ''' Every member of this class is a one-line pass-through. The arguments go to Service
        ''' unchanged, and its result comes back unchanged, including Nothing or an empty list.
        ''' Nothing is caught, so any exception from the call reaches the caller. This method
        ''' returns the service's String as it is; if it holds several values, splitting them is
        ''' left to the caller.
        ''' </summary>
        Public Function GetAllCheckoutedClinicIDs() As String Implements Model.ICommonDataService.GetAllCheckoutedClinicIDs
            Return Service.GetAllCheckoutedClinicIDs()
        End Function

        ''' <summary>
        ''' Server, Port and Timeout are forwarded untouched. The wrapper wraps the call in no
        ''' timeout, retry or wait of its own, so the caller blocks for as long as the service call
        ''' takes. The unit of Timeout is whatever the service expects.
        ''' </summary>
        Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements Model.ICommonDataService.IsServerAvailable
            Return Service.IsServerAvailable(Server, Port, Timeout)
        End Function

        ''' <summary>
        ''' FileStream and ErrorDescription are ByRef and handed straight into the service call, and
        ''' this method writes nothing into either of them itself. Whatever values they hold
        ''' afterwards come from the service. The Boolean is the service's own result.
        ''' </summary>
        Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements Model.ICommonDataService.ReadAllTextUpload
            Return Service.ReadAllTextUpload(FileName, FileStream, ErrorDescription)
        End Function

        Public Function GetStateAgencies() As List(Of Model.StateAgency) Implements Model.ICommonDataService.GetStateAgencies
            Return Service.GetStateAgencies()
        End Function

        ''' <summary>
        ''' MessageControlID is passed without trimming or any check for Nothing or an empty string,
        ''' so only the service decides how such values are treated.
        ''' </summary>
        Public Function GetPhalconMessages(MessageControlID As String) As List(Of Model.PhalconMessage) Implements Model.ICommonDataService.GetPhalconMessages
            Return Service.GetPhalconMessages(MessageControlID)
        End Function

        ' Call list criteria and counties
        Public Function GetCallListCriterias() As List(Of Model.CallListCriteria) Implements Model.ICommonDataService.GetCallListCriterias
            ' The list the service returns is passed back directly. The wrapper makes no copy and
            ' applies no sort or filter here.
            Return Service.GetCallListCriterias()
        End Function

        ''' <summary>
        ''' The Integer is the service's return value, unchanged. The wrapper does not write it back
        ''' into Criteria, so whether Criteria looks different after the call depends only on the
        ''' service.
        ''' </summary>
        Public Function SaveCallListCriteria(Criteria As Model.CallListCriteria) As Integer Implements Model.ICommonDataService.SaveCallListCriteria
            Return Service.SaveCallListCriteria(Criteria)
        End Function

        Public Function GetCounties() As List(Of Model.County) Implements Model.ICommonDataService.GetCounties
            Return Service.GetCounties()
        End Function

        Public Function SaveCommentThread(CommentThread As Model.CommentThread) As Integer Implements Model.ICommonDataService.SaveCommentThread
            Return Service.SaveCommentThread(CommentThread)
        End Function

        ''' <summary>
        ''' Takes a whole list and returns a List(Of Integer) from a single call. The wrapper does
        ''' not pair the returned integers with the input comments, so any correspondence by
        ''' position is defined by the service alone.
        ''' </summary>
        Public Function SaveComments(Comments As List(Of Model.Comment)) As List(Of Integer) Implements Model.ICommonDataService.SaveComments
            Return Service.SaveComments(Comments)
        End Function

        Public Function GetComments(CommentThreadID As Integer) As List(Of Model.Comment) Implements Model.ICommonDataService.GetComments
            Return Service.GetComments(CommentThreadID)
        End Function

        ''' <summary>
        ''' This is one of the Sub members, alongside DeleteWICStaff, AutodialFamilies,
        ''' SaveBatchGroup, the NavDashboard deletes and SavePotentialEligibleDetails. Because it
        ''' returns nothing, a caller learns of failure only through an exception thrown by the
        ''' service call.
        ''' </summary>
        Public Sub RestartBatchProcessGroup(BatchGroupID As Integer, FormulaSupplierID As Integer) Implements Model.ICommonDataService.RestartBatchProcessGroup
            Service.RestartBatchProcessGroup(BatchGroupID, FormulaSupplierID)
        End Sub

        ''' <summary>
        ''' There are two FtpConfig lookups, one by config type ID here and one by FormulaSupplierID
        ''' below. Each returns a single FtpConfig, or Nothing if that is what the service yields.
        ''' </summary>
        Public Function GetFtpConfig(FtpConfigTypeID As Integer) As Model.FtpConfig Implements Model.ICommonDataService.GetFtpConfig
            Return Service.GetFtpConfig(FtpConfigTypeID)
        End Function

        Public Function GetFtpConfigByFormulaSupplierID(FormulaSupplierID As Integer) As Model.FtpConfig Implements Model.ICommonDataService.GetFtpConfigByFormulaSupplierID
            Return Service.GetFtpConfigByFormulaSupplierID(FormulaSupplierID)
        End Function

        ''' <summary>
        ''' Any change the service makes is visible to the caller only through the returned Integer,
        ''' since this method hands back nothing else.
        ''' </summary>
        Public Function SaveFtpConfig(Config As Model.FtpConfig) As Integer Implements Model.ICommonDataService.SaveFtpConfig
            Return Service.SaveFtpConfig(Config)
        End Function

        Public Function GetCustomerServiceIssueByID(ID As Integer) As Model.CustomerServiceIssue Implements Model.ICommonDataService.GetCustomerServiceIssueByID
            Return Service.GetCustomerServiceIssueByID(ID)
        End Function

        Public Function InsertOrUpdateCustomerServiceIssue(Issue As Model.CustomerServiceIssue) As Model.CustomerServiceIssue Implements Model.ICommonDataService.InsertOrUpdateCustomerServiceIssue
            ' Returns the CustomerServiceIssue the service gives back, not the Issue passed in.
            ' Callers that need the state after saving should use the return value, because it may
            ' be a different instance from the argument.
            Return Service.InsertOrUpdateCustomerServiceIssue(Issue)
        End Function

        ''' <summary>
        ''' SearchCustomerServiceIssues and GetCustomerServiceIssueCount take the same
        ''' CustomerServiceIssueSearchCriteria type. The same Criteria object can therefore be sent
        ''' to both to get a list and a total that describe one search.
        ''' </summary>
        Public Function SearchCustomerServiceIssues(Criteria As Model.CustomerServiceIssueSearchCriteria) As List(Of Model.CustomerServiceIssue) Implements Model.ICommonDataService.SearchCustomerServiceIssues
            Return Service.SearchCustomerServiceIssues(Criteria)
        End Function

        Public Function GetCustomerServiceIssueCount(Criteria As Model.CustomerServiceIssueSearchCriteria) As Integer Implements Model.ICommonDataService.GetCustomerServiceIssueCount
            Return Service.GetCustomerServiceIssueCount(Criteria)
        End Function

        Public Function GetAppUserByID(AppUserID As Integer) As Model.AppUser Implements Model.ICommonDataService.GetAppUserByID
            Return Service.GetAppUserByID(AppUserID)
        End Function

        Public Function GetVendorOnlyByWicID(WicID As String) As Model.Vendor Implements Model.ICommonDataService.GetVendorOnlyByWicID
            Return Service.GetVendorOnlyByWicID(WicID)
        End Function

        Public Function GetAppRoles() As List(Of Model.AppRole) Implements Model.ICommonDataService.GetAppRoles
            Return Service.GetAppRoles()
        End Function

        Public Function GetSystemConfiguration() As Model.SystemConfiguration Implements Model.ICommonDataService.GetSystemConfiguration
            Return Service.GetSystemConfiguration()
        End Function

        ''' <summary>
        ''' Like InsertOrUpdateCustomerServiceIssue, this returns an object rather than an ID. The
        ''' returned SystemConfiguration, not the Configuration argument, is what the service
        ''' produced.
        ''' </summary>
        Public Function SaveSystemConfiguration(Configuration As Model.SystemConfiguration) As Model.SystemConfiguration Implements Model.ICommonDataService.SaveSystemConfiguration
            Return Service.SaveSystemConfiguration(Configuration)
        End Function

        ''' <summary>
        ''' Model.Configuration is a different type from the Model.SystemConfiguration used by the
        ''' two members above. The results of these getters are not interchangeable.
        ''' </summary>
        Public Function GetConfiguration() As Model.Configuration Implements Model.ICommonDataService.GetConfiguration
            Return Service.GetConfiguration()
        End Function

        Public Function GetClinic(ClinicID As Integer) As Model.Clinic Implements Model.ICommonDataService.GetClinic
            Return Service.GetClinic(ClinicID)
        End Function

        Public Function SaveClinic(Clinic As Model.Clinic) As Integer Implements Model.ICommonDataService.SaveClinic
            Return Service.SaveClinic(Clinic)
        End Function

        ''' <summary>
        ''' GetClinics and GetAllClinics both return List(Of Model.Clinic) through separate service
        ''' operations. The wrapper filters neither of them, so any difference between their results
        ''' comes from the service.
        ''' </summary>
        Public Function GetClinics() As List(Of Model.Clinic) Implements Model.ICommonDataService.GetClinics
            Return Service.GetClinics()
        End Function

        Public Function GetLocalAgencies() As List(Of Model.LocalAgency) Implements Model.ICommonDataService.GetLocalAgencies
            Return Service.GetLocalAgencies()
        End Function

        Public Function GetAllClinics() As List(Of Model.Clinic) Implements Model.ICommonDataService.GetAllClinics
            Return Service.GetAllClinics()
        End Function

        Public Function GetWICElementRanges() As List(Of Model.WICElementRangeValidation) Implements Model.ICommonDataService.GetWICElementRanges
            Return Service.GetWICElementRanges()
        End Function

        ' Food-benefit and M-O operations
        Public Function GetOutreachOrganizationToClinics(ID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.OutreachOrganizationToClinic) Implements Model.ICommonDataService.GetOutreachOrganizationToClinics
            ' LocalAgencyID and ClinicID are nullable. When either is Nothing it is forwarded as
            ' Nothing and is not turned into zero, so the service sees a missing value as missing.
            Return Service.GetOutreachOrganizationToClinics(ID, LocalAgencyID, ClinicID)
        End Function

        Public Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As Model.OutreachOrganization Implements Model.ICommonDataService.GetOutreachOrganizationByID
            Return Service.GetOutreachOrganizationByID(OutreachOrganizationID)
        End Function

        Public Function GetOutreachOrganizationTypes() As List(Of Model.Lookup.OutreachOrganizationType) Implements Model.ICommonDataService.GetOutreachOrganizationTypes
            Return Service.GetOutreachOrganizationTypes()
        End Function

        Public Function SearchOutreachOrganization(OutreachOrganizationID As Integer?, NullableOutreachOrganizationTypeID As Integer?, Name As String, ID As Integer, AgencyItem As List(Of Integer), ClinicItem As List(Of Integer)) As List(Of Model.OutreachOrganizationSearchResults) Implements Model.ICommonDataService.SearchOutreachOrganization
            ' Forwards six arguments in their original order. The two nullable IDs, Name and the
            ' two Integer lists are sent as they are, including Nothing. The lists are passed by
            ' reference with no copy made here.
            Return Service.SearchOutreachOrganization(OutreachOrganizationID, NullableOutreachOrganizationTypeID, Name, ID, AgencyItem, ClinicItem)
        End Function

        Public Function GetOutreachOrganizationSiteByID(ID As Integer) As Model.OutreachOrganizationSite Implements Model.ICommonDataService.GetOutreachOrganizationSiteByID
            Return Service.GetOutreachOrganizationSiteByID(ID)
        End Function

        Public Function GetNavPages() As IList(Of Model.NavPage) Implements Model.ICommonDataService.GetNavPages
            ' Unlike its neighbours, this returns IList(Of Model.NavPage) rather than List.
            ' Callers get only the members of the IList interface unless they cast the result.
            Return Service.GetNavPages()
        End Function

        Public Function GetAllNavDashboardGroups() As List(Of Model.NavDashboardGroup) Implements Model.ICommonDataService.GetAllNavDashboardGroups
            Return Service.GetAllNavDashboardGroups()
        End Function

        Public Function GetOrganization(OrganizationID As Integer) As Model.Organization Implements Model.ICommonDataService.GetOrganization
            Return Service.GetOrganization(OrganizationID)
        End Function

        Public Function DeleteNewsbyId(ID As Integer) As Boolean Implements Model.ICommonDataService.DeleteNewsbyId
            ' The Boolean comes straight from the service. The wrapper does not check it or raise
            ' an error on False, so the caller must test it.
            Return Service.DeleteNewsbyId(ID)
        End Function

        Public Function GetNewsbyId(NewsId As Integer) As Model.News Implements Model.ICommonDataService.GetNewsbyId
            Return Service.GetNewsbyId(NewsId)
        End Function

        Public Function SearchOutreachCampaigns(SearchCriteria As Model.OutreachCampaignSearchCriteria) As List(Of Model.OutreachCampaign) Implements Model.ICommonDataService.SearchOutreachCampaigns
            Return Service.SearchOutreachCampaigns(SearchCriteria)
        End Function

        ' Appointments, clinic hours and calendar operations
        Public Function AddOrUpdateToCommunicationQueue(Queue As Model.CommunicationQueue) As Integer Implements Model.ICommonDataService.AddOrUpdateToCommunicationQueue
            ' AddOrUpdateToCommunicationQueue returns an Integer, while the Results variant below
            ' returns a Boolean and also takes a DocumentXaml string. Both receive the same
            ' Model.CommunicationQueue type.
            Return Service.AddOrUpdateToCommunicationQueue(Queue)
        End Function

        Public Function AddOrUpdateToCommunicationQueueResults(Queue As Model.CommunicationQueue, DocumentXaml As String) As Boolean Implements Model.ICommonDataService.AddOrUpdateToCommunicationQueueResults
            ' DocumentXaml is forwarded as a plain String. This wrapper does no XAML parsing or
            ' validation, so malformed text is caught, if at all, only by the service.
            Return Service.AddOrUpdateToCommunicationQueueResults(Queue, DocumentXaml)
        End Function

        Public Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As Model.CommunicationTemplate Implements Model.ICommonDataService.GetCommunicationTemplate
            ' This is one of three template lookups. It looks up by communication type and
            ' template type; GetCommunicationTemplateByID uses the template's own ID;
            ' GetCommunicationTemplatesByTemplateEnumID returns a list rather than a single
            ' template.
            Return Service.GetCommunicationTemplate(CommunicationTypeID, TemplateTypeID)
        End Function

        Public Function GetPrintLabelTypes() As List(Of Model.Lookup.PrintLabelType) Implements Model.ICommonDataService.GetPrintLabelTypes
            Return Service.GetPrintLabelTypes()
        End Function

        Public Function GetCommunicationTypesByClinicID(ClinicID As Integer) As List(Of Model.CommunicationType) Implements Model.ICommonDataService.GetCommunicationTypesByClinicID
            Return Service.GetCommunicationTypesByClinicID(ClinicID)
        End Function

        Public Function GetCommunicationTemplateByID(ID As Integer) As Model.CommunicationTemplate Implements Model.ICommonDataService.GetCommunicationTemplateByID
            Return Service.GetCommunicationTemplateByID(ID)
        End Function

        Public Function GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID As Integer, CommunicationTypeID As Integer) As List(Of Model.CommunicationTemplate) Implements Model.ICommonDataService.GetCommunicationTemplatesByTemplateEnumID
            Return Service.GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID, CommunicationTypeID)
        End Function

        Public Function GetCommunicationTemplateContents(CommunicationTemplateID As Integer) As List(Of Model.CommunicationTemplateContent) Implements Model.ICommonDataService.GetCommunicationTemplateContents
            Return Service.GetCommunicationTemplateContents(CommunicationTemplateID)
        End Function

        Public Function AddOrUpdateCommunicationTemplate(Template As Model.CommunicationTemplate, Content As Model.CommunicationTemplateContent) As Integer Implements Model.ICommonDataService.AddOrUpdateCommunicationTemplate
            ' Sends the template and its content together in one call, so they reach the service
            ' as a pair rather than through two separate saves.
            Return Service.AddOrUpdateCommunicationTemplate(Template, Content)
        End Function

        ' Stored files of scanned documents and signatures
        Public Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean Implements Model.ICommonDataService.SaveStoredFile
            ' Sends the whole file as one Byte array with no chunking or streaming here. The size
            ' that can be sent is limited by memory and by whatever the service call accepts.
            Return Service.SaveStoredFile(FileName, Content)
        End Function

        Public Function GetStoredFile(FileName As String) As Byte() Implements Model.ICommonDataService.GetStoredFile
            ' Returns the whole stored file as a single Byte array keyed by FileName. Nothing or
            ' an empty array is handed back unchanged for the caller to check.
            Return Service.GetStoredFile(FileName)
        End Function

        Public Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of Model.ScannedDocument)) As Boolean Implements Model.ICommonDataService.SaveStaffEventScannedDocuments
            ' Sends all of Documents for one StaffEventID in a single call and returns the
            ' service's Boolean. SaveScannedDocument, further down, saves a single document and
            ' returns an Integer instead.
            Return Service.SaveStaffEventScannedDocuments(StaffEventID, Documents)
        End Function

        Public Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of Model.AppUser) Implements Model.ICommonDataService.GetActiveAppUsersByClinicID
            Return Service.GetActiveAppUsersByClinicID(ClinicID)
        End Function

        Public Function SaveWICStaff(Staff As Model.WICStaff) As Model.WICStaff Implements Model.ICommonDataService.SaveWICStaff
            ' Returns the WICStaff the service produces rather than the Staff passed in.
            ' DeleteWICStaff below takes only the ID and returns nothing.
            Return Service.SaveWICStaff(Staff)
        End Function

        Public Sub DeleteWICStaff(WICStaffID As Integer) Implements Model.ICommonDataService.DeleteWICStaff
            Service.DeleteWICStaff(WICStaffID)
        End Sub

        Public Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean Implements Model.ICommonDataService.SendMail
            ' Takes the framework's SerializeableMailMessage type rather than a System.Net.Mail
            ' type. The Boolean result comes from the service unchanged.
            Return Service.SendMail(Message)
        End Function

        Public Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer)) Implements Model.ICommonDataService.AutodialFamilies
            ' A Sub that forwards one StateAgencyID and a list of FamilyIDs. An empty or Nothing
            ' list is passed on as it is, without being checked first.
            Service.AutodialFamilies(StateAgencyID, FamilyIDs)
        End Sub

        Public Function GetAutomatedProcessingTasks() As List(Of Model.AutomatedProcessingTask) Implements Model.ICommonDataService.GetAutomatedProcessingTasks
            Return Service.GetAutomatedProcessingTasks()
        End Function

        Public Function SaveAutomatedProcessingTask(Task As Model.AutomatedProcessingTask) As Integer Implements Model.ICommonDataService.SaveAutomatedProcessingTask
            Return Service.SaveAutomatedProcessingTask(Task)
        End Function

        Public Function GetBatchProcessGroups() As List(Of Model.BatchProcessGroup) Implements Model.ICommonDataService.GetBatchProcessGroups
            Return Service.GetBatchProcessGroups()
        End Function

        Public Function GetBatchGroup(ID As Integer) As Model.Lookup.BatchGroup Implements Model.ICommonDataService.GetBatchGroup
            ' GetBatchGroup returns Model.Lookup.BatchGroup, whereas GetBatchProcessGroups returns
            ' Model.BatchProcessGroup items. They are different types, and SaveBatchGroup accepts
            ' only the Lookup one.
            Return Service.GetBatchGroup(ID)
        End Function

        Public Sub SaveBatchGroup(Group As Model.Lookup.BatchGroup) Implements Model.ICommonDataService.SaveBatchGroup
            Service.SaveBatchGroup(Group)
        End Sub

        Public Function SaveWICTask(Task As Model.WICTask) As Integer Implements Model.ICommonDataService.SaveWICTask
            Return Service.SaveWICTask(Task)
        End Function

        Public Function CloseWICTasks(VendorID As Integer?, CustomerServiceIssueID As Integer?, WICTaskTypeID As Integer, ClosedStatusID As Integer) As Integer Implements Model.ICommonDataService.CloseWICTasks
            ' VendorID and CustomerServiceIssueID are nullable and forwarded as they are, while
            ' the task type and closed status must always be given. The returned Integer comes
            ' from the service.
            Return Service.CloseWICTasks(VendorID, CustomerServiceIssueID, WICTaskTypeID, ClosedStatusID)
        End Function

        Public Function GetClinicMonitoringsByClinicID(ClinicID As Integer) As List(Of Model.ClinicMonitoring) Implements Model.ICommonDataService.GetClinicMonitoringsByClinicID
            ' Clinic monitorings can be read by clinic here or by local agency below. Both return
            ' List(Of Model.ClinicMonitoring), and SaveClinicMonitoring at the end of the class
            ' writes a single one.
            Return Service.GetClinicMonitoringsByClinicID(ClinicID)
        End Function

        Public Function GetClinicMonitoringsByLocalAgencyID(LocalAgencyID As Integer) As List(Of Model.ClinicMonitoring) Implements Model.ICommonDataService.GetClinicMonitoringsByLocalAgencyID
            Return Service.GetClinicMonitoringsByLocalAgencyID(LocalAgencyID)
        End Function

        Public Function GetAllMonitoringFunctionalAreas() As List(Of Model.MonitoringFunctionalArea) Implements Model.ICommonDataService.GetAllMonitoringFunctionalAreas
            Return Service.GetAllMonitoringFunctionalAreas()
        End Function

        Public Function SaveMonitoringFunctionalArea(Area As Model.MonitoringFunctionalArea, Tasks As List(Of Model.ClinicMonitoringTask)) As Integer Implements Model.ICommonDataService.SaveMonitoringFunctionalArea
            ' Sends the functional area and its task list in one call and returns an Integer.
            ' Removing tasks uses the separate DeleteClinicMonitoringTask, and removing the area
            ' uses DeleteMonitoringFunctionalArea.
            Return Service.SaveMonitoringFunctionalArea(Area, Tasks)
        End Function

        Public Function GetClinicMonitoringTasksByFunctionalArea(MonitoringFunctionalAreaID As Integer) As List(Of Model.ClinicMonitoringTask) Implements Model.ICommonDataService.GetClinicMonitoringTasksByFunctionalArea
            Return Service.GetClinicMonitoringTasksByFunctionalArea(MonitoringFunctionalAreaID)
        End Function

        Public Function DeleteMonitoringFunctionalArea(ID As Integer) As Boolean Implements Model.ICommonDataService.DeleteMonitoringFunctionalArea
            Return Service.DeleteMonitoringFunctionalArea(ID)
        End Function

        Public Function DeleteClinicMonitoringTask(ID As Integer) As Boolean Implements Model.ICommonDataService.DeleteClinicMonitoringTask
            Return Service.DeleteClinicMonitoringTask(ID)
        End Function

        Public Function GetLocalAgencyMonitoringSWOT(LocalAgencyMonitoringID As Integer) As Model.LocalAgencyMonitoringSWOT Implements Model.ICommonDataService.GetLocalAgencyMonitoringSWOT
            Return Service.GetLocalAgencyMonitoringSWOT(LocalAgencyMonitoringID)
        End Function

        Public Function SaveLocalAgencyMonitoringSWOT(SWOT As Model.LocalAgencyMonitoringSWOT) As Integer Implements Model.ICommonDataService.SaveLocalAgencyMonitoringSWOT
            ' The SWOT record is read by LocalAgencyMonitoringID above and saved here. This save
            ' returns an Integer rather than the saved object.
            Return Service.SaveLocalAgencyMonitoringSWOT(SWOT)
        End Function

        Public Function InsertOrUpdateCustomerServiceIssueAssignment(Assignment As Model.CustomerServiceIssueAssignment) As Model.CustomerServiceIssueAssignment Implements Model.ICommonDataService.InsertOrUpdateCustomerServiceIssueAssignment
            ' Both this method and SaveCustomerServiceIssueParty below return the object the
            ' service gives back. Callers should keep the returned instance rather than their
            ' argument.
            Return Service.InsertOrUpdateCustomerServiceIssueAssignment(Assignment)
        End Function

        Public Function SaveCustomerServiceIssueParty(Party As Model.CustomerServiceIssueParty) As Model.CustomerServiceIssueParty Implements Model.ICommonDataService.SaveCustomerServiceIssueParty
            Return Service.SaveCustomerServiceIssueParty(Party)
        End Function


        Public Function GetCommunicationTypeByID(ID As Integer) As Model.CommunicationType Implements Model.ICommonDataService.GetCommunicationTypeByID
            Return Service.GetCommunicationTypeByID(ID)
        End Function

        Public Function GetAllCommunicationFunctionalAreas() As List(Of Model.CommunicationFunctionalArea) Implements Model.ICommonDataService.GetAllCommunicationFunctionalAreas
            Return Service.GetAllCommunicationFunctionalAreas()
        End Function
        Public Function GetUnsentCommunicationQueue() As List(Of Model.CommunicationQueue) Implements Model.ICommonDataService.GetUnsentCommunicationQueue
            ' Takes no filter arguments at all. Which queue entries count as unsent is decided
            ' entirely by the service.
            Return Service.GetUnsentCommunicationQueue()
        End Function

        Public Function GetDashboardNewsList(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of Model.News) Implements Model.ICommonDataService.GetDashboardNewsList
            ' The three news getters share StateID, LAID and ClinicID as plain Integers, not
            ' nullables. A caller cannot pass Nothing here to mean "no value", unlike
            ' GetNavDashboardGroupsForUser below.
            Return Service.GetDashboardNewsList(StateID, LAID, ClinicID)
        End Function

        Public Function GetAllUnexpiredNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of Model.News) Implements Model.ICommonDataService.GetAllUnexpiredNews
            Return Service.GetAllUnexpiredNews(StateID, LAID, ClinicID)
        End Function

        Public Function GetAllNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of Model.News) Implements Model.ICommonDataService.GetAllNews
            Return Service.GetAllNews(StateID, LAID, ClinicID)
        End Function

        Public Function SaveNews(Item As Model.News) As Integer Implements Model.ICommonDataService.SaveNews
            Return Service.SaveNews(Item)
        End Function

        Public Function GetNavDashboardGroupsForUser(AppUserID As Integer, StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of Model.NavDashboardGroup) Implements Model.ICommonDataService.GetNavDashboardGroupsForUser
            ' AppUserID is required, while StateAgencyID, LocalAgencyID and ClinicID are nullable.
            ' Any of the three can be sent as Nothing, and it reaches the service unchanged.
            Return Service.GetNavDashboardGroupsForUser(AppUserID, StateAgencyID, LocalAgencyID, ClinicID)
        End Function

        Public Function SaveNavDashboardGroup(Group As Model.NavDashboardGroup) As Integer Implements Model.ICommonDataService.SaveNavDashboardGroup
            ' The save and delete pairs for dashboard groups and items differ in their results.
            ' The saves return an Integer, while the deletes are Subs that report nothing back.
            Return Service.SaveNavDashboardGroup(Group)
        End Function

        Public Sub DeleteNavDashboardGroup(ID As Integer) Implements Model.ICommonDataService.DeleteNavDashboardGroup
            Service.DeleteNavDashboardGroup(ID)
        End Sub

        Public Function SaveNavDashboardItem(Item As Model.NavDashboardItem) As Integer Implements Model.ICommonDataService.SaveNavDashboardItem
            Return Service.SaveNavDashboardItem(Item)
        End Function

        Public Sub DeleteNavDashboardItem(ID As Integer) Implements Model.ICommonDataService.DeleteNavDashboardItem
            Service.DeleteNavDashboardItem(ID)
        End Sub

        Public Function GetReports() As List(Of Model.Reports) Implements Model.ICommonDataService.GetReports
            Return Service.GetReports()
        End Function

        Public Function SaveReports(Reports As List(Of Model.Reports)) As Boolean Implements Model.ICommonDataService.SaveReports
            ' Saves the whole list of Model.Reports in one call. A single Boolean covers the
            ' batch; the wrapper offers no result for each item.
            Return Service.SaveReports(Reports)
        End Function

        Public Function GetReportTypes() As List(Of Model.ReportType) Implements Model.ICommonDataService.GetReportTypes
            Return Service.GetReportTypes()
        End Function

        Public Function GetRegionalArea(ID As Integer) As Model.RegionalArea Implements Model.ICommonDataService.GetRegionalArea
            Return Service.GetRegionalArea(ID)
        End Function

        Public Function GetRegionalAreaClinics(ClinicID As Integer) As List(Of Model.RegionalAreaClinic) Implements Model.ICommonDataService.GetRegionalAreaClinics
            ' The parameter is a ClinicID, not a regional area ID. It returns the list of
            ' RegionalAreaClinic rows the service finds for that clinic.
            Return Service.GetRegionalAreaClinics(ClinicID)
        End Function

        Public Function FindOutreachOrganizationsAtAddress(PhysicalAddress As Model.Address, ExceptID As Integer) As List(Of Model.OutreachOrganization) Implements Model.ICommonDataService.FindOutreachOrganizationsAtAddress
            ' PhysicalAddress and ExceptID are forwarded unchanged. The wrapper does not inspect
            ' the address or check that it is not Nothing.
            Return Service.FindOutreachOrganizationsAtAddress(PhysicalAddress, ExceptID)
        End Function

        Public Function OutreachOrganizationNameExists(Name As String, ExceptID As Integer) As Boolean Implements Model.ICommonDataService.OutreachOrganizationNameExists
            ' Name is passed as it is, with no trimming or change of case. Whether names are
            ' compared ignoring case depends only on the service.
            Return Service.OutreachOrganizationNameExists(Name, ExceptID)
        End Function

        Public Function SaveOutreachOrganization(Organization As Model.OutreachOrganization, ServedAgenciesAndClinics As List(Of Model.OutreachOrganizationToClinic)) As Model.OutreachOrganization Implements Model.ICommonDataService.SaveOutreachOrganization
            ' Sends the organization and its ServedAgenciesAndClinics list in one call. It returns
            ' the OutreachOrganization the service produces, which may not be the instance passed
            ' in.
            Return Service.SaveOutreachOrganization(Organization, ServedAgenciesAndClinics)
        End Function

        Public Function DeleteOutreachOrganizationContactPerson(OutreachOrganizationID As Integer, ContactPersonID As Integer) As Boolean Implements Model.ICommonDataService.DeleteOutreachOrganizationContactPerson
            Return Service.DeleteOutreachOrganizationContactPerson(OutreachOrganizationID, ContactPersonID)
        End Function

        Public Function SaveOutreachOrganizationSite(Site As Model.OutreachOrganizationSite) As Model.OutreachOrganizationSite Implements Model.ICommonDataService.SaveOutreachOrganizationSite
            Return Service.SaveOutreachOrganizationSite(Site)
        End Function

        Public Function SavePotentialEligible(Data As Model.PotentialEligible, DeletedIDs As List(Of Integer)) As Integer Implements Model.ICommonDataService.SavePotentialEligible
            ' Data and the DeletedIDs list go to the service together in a single call. The
            ' Integer returned is the service's own result.
            Return Service.SavePotentialEligible(Data, DeletedIDs)
        End Function

        Public Function SearchPotentialEligibleData(PotentialEligibleTypeID As Integer, StartDate As Date?, EndDate As Date?) As List(Of Model.PotentialEligible) Implements Model.ICommonDataService.SearchPotentialEligibleData
            ' StartDate and EndDate are nullable Dates. Either can be Nothing and is forwarded as
            ' Nothing, so an open-ended range is expressed by leaving one bound out.
            Return Service.SearchPotentialEligibleData(PotentialEligibleTypeID, StartDate, EndDate)
        End Function

        Public Function DeletePotentialEligibleData(ID As Integer) As Boolean Implements Model.ICommonDataService.DeletePotentialEligibleData
            Return Service.DeletePotentialEligibleData(ID)
        End Function

        Public Sub SavePotentialEligibleDetails(Details As List(Of Model.PotentialEligibleDetail)) Implements Model.ICommonDataService.SavePotentialEligibleDetails
            Service.SavePotentialEligibleDetails(Details)
        End Sub

        Public Function GetPotentialEligibleDetailPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of Model.SortDescription), Filter As Model.PotentialEligibleDetailFilter) As List(Of Model.PotentialEligibleDetail) Implements Model.ICommonDataService.GetPotentialEligibleDetailPage
            ' Fetches one page of details. GetPotentialEligibleDetailCount below takes the same
            ' filter type and gives the total. For example, a count of 95 with a RecordCount of 20
            ' needs ceiling(95 / 20) = 5 page calls. Whether StartRecord counts from zero or one
            ' is set by the service.
            Return Service.GetPotentialEligibleDetailPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        Public Function GetPotentialEligibleDetailCount(Filter As Model.PotentialEligibleDetailFilter) As Integer Implements Model.ICommonDataService.GetPotentialEligibleDetailCount
            ' Use the same Filter as for GetPotentialEligibleDetailPage so that the total and the
            ' pages describe the same rows.
            Return Service.GetPotentialEligibleDetailCount(Filter)
        End Function

        Public Function SaveScannedDocument(Document As Model.ScannedDocument) As Integer Implements Model.ICommonDataService.SaveScannedDocument
            Return Service.SaveScannedDocument(Document)
        End Function

        Public Function SaveOutreachCampaign(Campaign As Model.OutreachCampaign) As Integer Implements Model.ICommonDataService.SaveOutreachCampaign
            Return Service.SaveOutreachCampaign(Campaign)
        End Function

        Public Function CallSavePhalconData(PhalconData As String) As String Implements Model.ICommonDataService.CallSavePhalconData
            ' Takes a String and returns a String. The wrapper neither parses nor builds the
            ' PhalconData content; both ends are left exactly as the service and the caller handle
            ' them.
            Return Service.CallSavePhalconData(PhalconData)
        End Function

        Public Function InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID As Integer, AutomatedProcessID As Integer) As Integer Implements Model.ICommonDataService.InsertOrUpdateFormulaSupplierToAutomatedProcess
            ' The Integer returned by InsertOrUpdate comes from the service.
            ' GetFormulaSupplierToAutomatedProcess below reads the mapping back, keyed by
            ' AutomatedProcessID alone.
            Return Service.InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID, AutomatedProcessID)
        End Function

        Public Function GetFormulaSupplierToAutomatedProcess(AutomatedProcessID As Integer) As Model.FormulaSupplierToAutomatedProcess Implements Model.ICommonDataService.GetFormulaSupplierToAutomatedProcess
            Return Service.GetFormulaSupplierToAutomatedProcess(AutomatedProcessID)
        End Function

        Public Function GetColorSchemes() As List(Of Model.ctColorScheme) Implements Model.ICommonDataService.GetColorSchemes
            Return Service.GetColorSchemes()
        End Function

        Public Function LogResearchSearch(SearchID As String, FromDate As Date, ToDate As Date) As List(Of Model.LogSearchResult) Implements Model.ICommonDataService.LogResearchSearch
            ' FromDate and ToDate are plain Dates, not nullables, so both bounds are always sent.
            ' GetResearchLog below fetches a single Model.Log by its Integer ID.
            Return Service.LogResearchSearch(SearchID, FromDate, ToDate)
        End Function

        Public Function GetResearchLog(ID As Integer) As Model.Log Implements Model.ICommonDataService.GetResearchLog
            Return Service.GetResearchLog(ID)
        End Function

        Public Function GetWICElementThresholds() As List(Of Model.WICElementThreshold) Implements Model.ICommonDataService.GetWICElementThresholds
            Return Service.GetWICElementThresholds()
        End Function

        Public Function GetClinicFunctionOrders(ClinicID As Integer, StateAgencyID As Integer) As List(Of Model.ClinicFunctionOrder) Implements Model.ICommonDataService.GetClinicFunctionOrders
            Return Service.GetClinicFunctionOrders(ClinicID, StateAgencyID)
        End Function

        Public Function GetReferenceTableSettings() As String Implements Model.ICommonDataService.GetReferenceTableSettings
            ' Returns the settings as one String, which the wrapper does not parse.
            ' GetReferenceTableRecords and SaveReferenceTableRecords move each table's rows as a
            ' DataTable instead of a Model type.
            Return Service.GetReferenceTableSettings()
        End Function

        Public Function GetReferenceTableRecords(TableName As String) As DataTable Implements Model.ICommonDataService.GetReferenceTableRecords
            ' The layout of the returned DataTable depends on TableName and is decided by the
            ' service. This wrapper expects no particular columns.
            Return Service.GetReferenceTableRecords(TableName)
        End Function

        Public Function GetReferenceTables() As List(Of Model.ReferenceTable) Implements Model.ICommonDataService.GetReferenceTables
            Return Service.GetReferenceTables()
        End Function

        Public Function SaveReferenceTableRecords(Table As DataTable) As Boolean Implements Model.ICommonDataService.SaveReferenceTableRecords
            ' Sends the whole DataTable in one call and returns the service's Boolean. Row states
            ' and changes are whatever the caller left in the table.
            Return Service.SaveReferenceTableRecords(Table)
        End Function

        Public Function GetCommunicationTemplateFields() As List(Of Model.CommunicationTemplateFields) Implements Model.ICommonDataService.GetCommunicationTemplateFields
            Return Service.GetCommunicationTemplateFields()
        End Function

        Public Function GetCommunicationTemplateFieldHeaders() As List(Of Model.CommunicationTemplateFieldHeader) Implements Model.ICommonDataService.GetCommunicationTemplateFieldHeaders
            Return Service.GetCommunicationTemplateFieldHeaders()
        End Function

        Public Function GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID As Integer) As List(Of Model.CommunicationFunctionalAreaToCommunicationTemplateFields) Implements Model.ICommonDataService.GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID
            ' Returns the field mappings for one communication functional area, keyed by
            ' FunctionalAreaID. GetCommunicationTemplateFields above lists fields with no key at
            ' all.
            Return Service.GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID)
        End Function

        Public Function GetRegionalAreaAssociations(StateAgencyID As Integer, AsOf As Date) As List(Of Model.RegionalAreaTransport) Implements Model.ICommonDataService.GetRegionalAreaAssociations
            ' AsOf is a required Date, so the service is always asked for the associations at a
            ' specific date.
            Return Service.GetRegionalAreaAssociations(StateAgencyID, AsOf)
        End Function

        Public Function GetCommunicationResultByID(CommunicationQueueID As Integer) As Model.CommunicationResults Implements Model.ICommonDataService.GetCommunicationResultByID
            ' The key is a CommunicationQueueID, not an ID of the result itself. The method
            ' returns the single Model.CommunicationResults for that queue entry.
            Return Service.GetCommunicationResultByID(CommunicationQueueID)
        End Function

        Public Function GetIssuedReasons() As List(Of ProxyService.IssuedReason) Implements Model.ICommonDataService.GetIssuedReasons
            ' This is the only member whose element type comes from the ProxyService namespace
            ' rather than Model, although it still implements the Model interface member.
            Return Service.GetIssuedReasons()
        End Function

        Public Function SaveClinicMonitoring(Monitoring As Model.ClinicMonitoring) As Integer Implements Model.ICommonDataService.SaveClinicMonitoring
            ' Saves one ClinicMonitoring and returns the service's Integer. The two
            ' GetClinicMonitorings methods above read the saved records back by clinic or by local
            ' agency.
            Return Service.SaveClinicMonitoring(Monitoring)
        End Function

    End Class

End Namespace
