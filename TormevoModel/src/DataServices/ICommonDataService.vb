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


        ' Call list criteria and counties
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

        ''' <summary>Starts the batch group's processes again; FormulaSupplierID (0: none) picks the rebate files.</summary>
        <OperationContract()>
        Sub RestartBatchProcessGroup(BatchGroupID As Integer, FormulaSupplierID As Integer)

        ''' <summary>The transfer settings of that type; Nothing when none are kept.</summary>
        <OperationContract()>
        Function GetFtpConfig(FtpConfigTypeID As Integer) As FtpConfig

        ''' <summary>The manufacturer's rebate-file transfer settings; Nothing when none are kept.</summary>
        <OperationContract()>
        Function GetFtpConfigByFormulaSupplierID(FormulaSupplierID As Integer) As FtpConfig

        ''' <summary>Keeps the settings (a typed password also goes to PasswordE); returns their ID.</summary>
        <OperationContract()>
        Function SaveFtpConfig(Config As FtpConfig) As Integer

        <OperationContract()>
        Function GetCustomerServiceIssueByID(ID As Integer) As CustomerServiceIssue

        ''' <summary>Keeps the issue (a new one is stamped with today as its creation date); returns it as kept.</summary>
        <OperationContract()>
        Function InsertOrUpdateCustomerServiceIssue(Issue As CustomerServiceIssue) As CustomerServiceIssue

        ''' <summary>The issues that match the criteria's issue fields, paged by StartRecord (from 1) and RecordsPerPage (0: all). The reporter and subject criteria are not matched: the issue's parties are not kept.</summary>
        <OperationContract()>
        Function SearchCustomerServiceIssues(Criteria As CustomerServiceIssueSearchCriteria) As List(Of CustomerServiceIssue)

        <OperationContract()>
        Function GetCustomerServiceIssueCount(Criteria As CustomerServiceIssueSearchCriteria) As Integer

        <OperationContract()>
        Function GetAppUserByID(AppUserID As Integer) As AppUser

        <OperationContract()>
        Function GetVendorOnlyByWicID(WicID As String) As Vendor

        <OperationContract()>
        Function GetAppRoles() As List(Of AppRole)

        ''' <summary>The system-wide settings; a new, empty set when none were saved yet.</summary>
        <OperationContract()>
        Function GetSystemConfiguration() As SystemConfiguration

        ''' <summary>Stores the system-wide settings and returns them as kept.</summary>
        <OperationContract()>
        Function SaveSystemConfiguration(Configuration As SystemConfiguration) As SystemConfiguration

        ''' <summary>The lookup lists the screens fill their choices from.</summary>
        <OperationContract()>
        Function GetConfiguration() As Configuration

        ''' <summary>The clinic of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetClinic(ClinicID As Integer) As Clinic

        ''' <summary>Adds the clinic, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveClinic(Clinic As Clinic) As Integer

        <OperationContract()>
        Function GetClinics() As List(Of Clinic)

        <OperationContract()>
        Function GetLocalAgencies() As List(Of LocalAgency)

        <OperationContract()>
        Function GetAllClinics() As List(Of Clinic)

        ''' <summary>The configured plausible and absolute ranges of the WIC elements.</summary>
        <OperationContract()>
        Function GetWICElementRanges() As List(Of WICElementRangeValidation)

        ' Food-benefit and M-O operations
        <OperationContract()>
        Function GetOutreachOrganizationToClinics(ID As Integer, Arg1 As Integer?, Arg2 As Integer?) As List(Of OutreachOrganizationToClinic)

        <OperationContract()>
        Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization

        <OperationContract()>
        Function GetOutreachOrganizationTypes() As List(Of Lookup.OutreachOrganizationType)

        <OperationContract()>
        Function SearchOutreachOrganization(OutreachOrganizationID As Integer?, NullableOutreachOrganizationTypeID As Integer?, Name As String, ID As Integer, AgencyItem As List(Of Integer), ClinicItem As List(Of Integer)) As List(Of OutreachOrganizationSearchResults)

        <OperationContract()>
        Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite

        <OperationContract()>
        Function GetNavPages() As IList(Of NavPage)

        <OperationContract()>
        Function GetAllNavDashboardGroups() As List(Of NavDashboardGroup)

        <OperationContract()>
        Function GetOrganization(OrganizationID As Integer) As Organization

        <OperationContract()>
        Function DeleteNewsbyId(ID As Integer) As Boolean

        <OperationContract()>
        Function GetNewsbyId(NewsId As Integer) As News

        <OperationContract()>
        Function SearchOutreachCampaigns(SearchCriteria As OutreachCampaignSearchCriteria) As List(Of OutreachCampaign)
        ''' <summary>The active users holding a role in that clinic.</summary>
        <OperationContract()>
        Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of AppUser)

        ''' <summary>Stores the WIC staff record and returns it as kept (with its ID).</summary>
        <OperationContract()>
        Function SaveWICStaff(Staff As WICStaff) As WICStaff

        <OperationContract()>
        Sub DeleteWICStaff(WICStaffID As Integer)

        ''' <summary>Sends the message through the mail relay; False when it could not be sent.</summary>
        <OperationContract()>
        Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean

        ''' <summary>Queues the families for the state agency's automated dialer.</summary>
        <OperationContract()>
        Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer))

        ''' <summary>The scheduled batch tasks.</summary>
        <OperationContract()>
        Function GetAutomatedProcessingTasks() As List(Of AutomatedProcessingTask)

        ''' <summary>Stores the scheduled batch task; returns its ID.</summary>
        <OperationContract()>
        Function SaveAutomatedProcessingTask(Task As AutomatedProcessingTask) As Integer

        ' Appointments, clinic hours and calendar operations
        ''' <summary>Queues (or updates) the communication; returns its ID.</summary>
        <OperationContract()>
        Function AddOrUpdateToCommunicationQueue(Queue As CommunicationQueue) As Integer

        ''' <summary>Saves the queued communication's outcome with the document that was sent.</summary>
        <OperationContract()>
        Function AddOrUpdateToCommunicationQueueResults(Queue As CommunicationQueue, DocumentXaml As String) As Boolean

        ''' <summary>The template of the communication type for that way of sending (print, email, text...); Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As CommunicationTemplate

        ''' <summary>The label sheets labels can be printed on.</summary>
        <OperationContract()>
        Function GetPrintLabelTypes() As List(Of Lookup.PrintLabelType)

        ''' <summary>The clinic's own communication types and those kept for every clinic.</summary>
        <OperationContract()>
        Function GetCommunicationTypesByClinicID(ClinicID As Integer) As List(Of CommunicationType)

        <OperationContract()>
        Function GetCommunicationTemplateByID(ID As Integer) As CommunicationTemplate

        ''' <summary>The templates of the communication type for that notice, at every level (state, local agency, clinic).</summary>
        <OperationContract()>
        Function GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID As Integer, CommunicationTypeID As Integer) As List(Of CommunicationTemplate)

        ''' <summary>The template's text in each language.</summary>
        <OperationContract()>
        Function GetCommunicationTemplateContents(CommunicationTemplateID As Integer) As List(Of CommunicationTemplateContent)

        ''' <summary>Saves the template and its text in one language (replacing the text it had in that language); returns the template's ID.</summary>
        <OperationContract()>
        Function AddOrUpdateCommunicationTemplate(Template As CommunicationTemplate, Content As CommunicationTemplateContent) As Integer

        ' Stored files of scanned documents and signatures
        ''' <summary>Keeps the file under its name, replacing one of the same name.</summary>
        <OperationContract()>
        Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean

        ''' <summary>The content of the file of that name; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetStoredFile(FileName As String) As Byte()

        ''' <summary>Saves the documents and keeps them as the staff event's document list.</summary>
        <OperationContract()>
        Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of ScannedDocument)) As Boolean
        ''' <summary>The batch groups, each with its system process and the logs its batch processes wrote.</summary>
        <OperationContract()>
        Function GetBatchProcessGroups() As List(Of BatchProcessGroup)

        ''' <summary>The batch group of that ID; Nothing when none is kept.</summary>
        <OperationContract()>
        Function GetBatchGroup(ID As Integer) As Lookup.BatchGroup

        ''' <summary>Stores the batch group under its ID.</summary>
        <OperationContract()>
        Sub SaveBatchGroup(Group As Lookup.BatchGroup)

        ''' <summary>Adds the WIC task, or updates it when it has an ID; returns its ID.</summary>
        <OperationContract()>
        Function SaveWICTask(Task As WICTask) As Integer

        ''' <summary>
        ''' Gives the open tasks of that type (and of the vendor or customer service issue, when given)
        ''' the closed status and today's completion date; returns how many.
        ''' </summary>
        <OperationContract()>
        Function CloseWICTasks(VendorID As Integer?, CustomerServiceIssueID As Integer?, WICTaskTypeID As Integer, ClosedStatusID As Integer) As Integer

        ''' <summary>The clinic's monitoring records.</summary>
        <OperationContract()>
        Function GetClinicMonitoringsByClinicID(ClinicID As Integer) As List(Of ClinicMonitoring)

        ''' <summary>The local agency's monitoring records.</summary>
        <OperationContract()>
        Function GetClinicMonitoringsByLocalAgencyID(LocalAgencyID As Integer) As List(Of ClinicMonitoring)

        <OperationContract()>
        Function GetAllMonitoringFunctionalAreas() As List(Of MonitoringFunctionalArea)

        ''' <summary>Stores the functional area and its task list (in place of the one it had); returns the area's ID.</summary>
        <OperationContract()>
        Function SaveMonitoringFunctionalArea(Area As MonitoringFunctionalArea, Tasks As List(Of ClinicMonitoringTask)) As Integer

        ''' <summary>The task list of the functional area.</summary>
        <OperationContract()>
        Function GetClinicMonitoringTasksByFunctionalArea(MonitoringFunctionalAreaID As Integer) As List(Of ClinicMonitoringTask)

        ''' <summary>Removes the functional area and its task list; False when there was none.</summary>
        <OperationContract()>
        Function DeleteMonitoringFunctionalArea(ID As Integer) As Boolean

        <OperationContract()>
        Function DeleteClinicMonitoringTask(ID As Integer) As Boolean

        ''' <summary>The SWOT analysis of the monitoring; Nothing when none was written.</summary>
        <OperationContract()>
        Function GetLocalAgencyMonitoringSWOT(LocalAgencyMonitoringID As Integer) As LocalAgencyMonitoringSWOT

        <OperationContract()>
        Function SaveLocalAgencyMonitoringSWOT(SWOT As LocalAgencyMonitoringSWOT) As Integer

        ''' <summary>Saves the issue's assignment (a new one when ID is 0) and returns it as saved.</summary>
        <OperationContract()>
        Function InsertOrUpdateCustomerServiceIssueAssignment(Assignment As CustomerServiceIssueAssignment) As CustomerServiceIssueAssignment

        ''' <summary>Saves a reporter or subject of an issue and returns it as saved.</summary>
        <OperationContract()>
        Function SaveCustomerServiceIssueParty(Party As CustomerServiceIssueParty) As CustomerServiceIssueParty


        ''' <summary>The communication type of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetCommunicationTypeByID(ID As Integer) As CommunicationType

        <OperationContract()>
        Function GetAllCommunicationFunctionalAreas() As List(Of CommunicationFunctionalArea)
        ''' <summary>The communication queue entries not sent yet.</summary>
        <OperationContract()>
        Function GetUnsentCommunicationQueue() As List(Of CommunicationQueue)

        ''' <summary>The news posted for the state agency, local agency or clinic given (0 for a level not asked), current now, by priority.</summary>
        <OperationContract()>
        Function GetDashboardNewsList(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)

        ''' <summary>The news posted for the levels given (0 for a level not asked) that has not expired.</summary>
        <OperationContract()>
        Function GetAllUnexpiredNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)

        ''' <summary>All news posted for the levels given (0 for a level not asked), expired or not.</summary>
        <OperationContract()>
        Function GetAllNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News)

        ''' <summary>Stores the news item; returns its ID.</summary>
        <OperationContract()>
        Function SaveNews(Item As News) As Integer

        ''' <summary>The dashboard groups, each with its links in display order, shown to the user at the location.</summary>
        <OperationContract()>
        Function GetNavDashboardGroupsForUser(AppUserID As Integer, StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of NavDashboardGroup)

        <OperationContract()>
        Function SaveNavDashboardGroup(Group As NavDashboardGroup) As Integer

        <OperationContract()>
        Sub DeleteNavDashboardGroup(ID As Integer)

        <OperationContract()>
        Function SaveNavDashboardItem(Item As NavDashboardItem) As Integer

        <OperationContract()>
        Sub DeleteNavDashboardItem(ID As Integer)

        ''' <summary>Every report kept, with its report type.</summary>
        <OperationContract()>
        Function GetReports() As List(Of Reports)

        ''' <summary>Stores every report of the list (new ones when their ID is 0).</summary>
        <OperationContract()>
        Function SaveReports(Reports As List(Of Reports)) As Boolean

        <OperationContract()>
        Function GetReportTypes() As List(Of ReportType)

        ''' <summary>The regional area of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetRegionalArea(ID As Integer) As RegionalArea

        ''' <summary>The clinic's regional area associations, past and present.</summary>
        <OperationContract()>
        Function GetRegionalAreaClinics(ClinicID As Integer) As List(Of RegionalAreaClinic)

        ''' <summary>The organizations other than ExceptID whose physical address has the same street, city and zip code.</summary>
        <OperationContract()>
        Function FindOutreachOrganizationsAtAddress(PhysicalAddress As Address, ExceptID As Integer) As List(Of OutreachOrganization)

        ''' <summary>True when an organization other than ExceptID has this name (case ignored).</summary>
        <OperationContract()>
        Function OutreachOrganizationNameExists(Name As String, ExceptID As Integer) As Boolean

        ''' <summary>Stores the organization (new when its ID is 0) with its contacts and the local agencies and clinics it serves; returns it as stored.</summary>
        <OperationContract()>
        Function SaveOutreachOrganization(Organization As OutreachOrganization, ServedAgenciesAndClinics As List(Of OutreachOrganizationToClinic)) As OutreachOrganization

        ''' <summary>Deletes the contact and drops it from the organization's contacts; False when there is no such contact.</summary>
        <OperationContract()>
        Function DeleteOutreachOrganizationContactPerson(OutreachOrganizationID As Integer, ContactPersonID As Integer) As Boolean

        ''' <summary>Stores the site (new when its ID is 0) with its contacts and physical address; returns it as stored.</summary>
        <OperationContract()>
        Function SaveOutreachOrganizationSite(Site As OutreachOrganizationSite) As OutreachOrganizationSite

        ''' <summary>Stores the caseload eligibility data set with its detail rows, less the detail rows of DeletedIDs; returns its ID.</summary>
        <OperationContract()>
        Function SavePotentialEligible(Data As PotentialEligible, DeletedIDs As List(Of Integer)) As Integer

        ''' <summary>The data sets of that type (0: any) tracked within the dates (Nothing: open), by tracking date.</summary>
        <OperationContract()>
        Function SearchPotentialEligibleData(PotentialEligibleTypeID As Integer, StartDate As Date?, EndDate As Date?) As List(Of PotentialEligible)

        ''' <summary>Deletes the data set and its detail rows; False when there was none.</summary>
        <OperationContract()>
        Function DeletePotentialEligibleData(ID As Integer) As Boolean

        ''' <summary>Stores the detail rows.</summary>
        <OperationContract()>
        Sub SavePotentialEligibleDetails(Details As List(Of PotentialEligibleDetail))

        ''' <summary>A page of the detail rows that pass the filter, sorted.</summary>
        <OperationContract()>
        Function GetPotentialEligibleDetailPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As PotentialEligibleDetailFilter) As List(Of PotentialEligibleDetail)

        ''' <summary>How many detail rows pass the filter.</summary>
        <OperationContract()>
        Function GetPotentialEligibleDetailCount(Filter As PotentialEligibleDetailFilter) As Integer

        ''' <summary>Stores a scanned document (a new one gets the next ID); returns its ID.</summary>
        <OperationContract()>
        Function SaveScannedDocument(Document As ScannedDocument) As Integer

        ''' <summary>Saves the outreach campaign; returns its ID.</summary>
        <OperationContract()>
        Function SaveOutreachCampaign(Campaign As OutreachCampaign) As Integer

        ''' <summary>Keeps the demographic data of a Phalcon request (the Phalcon message text) for the participant it names; returns the error text, empty when it was kept.</summary>
        <OperationContract()>
        Function CallSavePhalconData(PhalconData As String) As String

        ''' <summary>Links the automated processing task to the formula supplier, replacing the task's earlier link; returns the link's ID.</summary>
        <OperationContract()>
        Function InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID As Integer, AutomatedProcessID As Integer) As Integer

        ''' <summary>The formula supplier link of that automated processing task; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetFormulaSupplierToAutomatedProcess(AutomatedProcessID As Integer) As FormulaSupplierToAutomatedProcess

        ''' <summary>Every colour scheme, in display order.</summary>
        <OperationContract()>
        Function GetColorSchemes() As List(Of ctColorScheme)

        ''' <summary>The logs written under the search ID (any when empty) created from FromDate to ToDate, days included.</summary>
        <OperationContract()>
        Function LogResearchSearch(SearchID As String, FromDate As Date, ToDate As Date) As List(Of LogSearchResult)

        ''' <summary>The log of that ID; Nothing when there is none.</summary>
        <OperationContract()>
        Function GetResearchLog(ID As Integer) As Log

        ''' <summary>Every configured WIC element threshold.</summary>
        <OperationContract()>
        Function GetWICElementThresholds() As List(Of WICElementThreshold)

        ''' <summary>The function orders of the clinic (0: the state agency's order) in display order, with their pages.</summary>
        <OperationContract()>
        Function GetClinicFunctionOrders(ClinicID As Integer, StateAgencyID As Integer) As List(Of ClinicFunctionOrder)

        ''' <summary>The reference table settings (foreign table mappings, locked records, display and hidden columns) as an XML document.</summary>
        <OperationContract()>
        Function GetReferenceTableSettings() As String

        ''' <summary>Every record of the reference table of that name.</summary>
        <OperationContract()>
        Function GetReferenceTableRecords(TableName As String) As DataTable

        ''' <summary>The reference tables the editor can open, by name.</summary>
        <OperationContract()>
        Function GetReferenceTables() As List(Of ReferenceTable)

        ''' <summary>Keeps the records of the reference table named by the table's TableName.</summary>
        <OperationContract()>
        Function SaveReferenceTableRecords(Table As DataTable) As Boolean

        ''' <summary>Every communication template field.</summary>
        <OperationContract()>
        Function GetCommunicationTemplateFields() As List(Of CommunicationTemplateFields)

        ''' <summary>Every communication template field header.</summary>
        <OperationContract()>
        Function GetCommunicationTemplateFieldHeaders() As List(Of CommunicationTemplateFieldHeader)

        ''' <summary>The template field links of a communication functional area.</summary>
        <OperationContract()>
        Function GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID As Integer) As List(Of CommunicationFunctionalAreaToCommunicationTemplateFields)

        ''' <summary>The regional areas of the state agency's clinics in effect on that day (started by then, not ended before it), each with its clinics' IDs.</summary>
        <OperationContract()>
        Function GetRegionalAreaAssociations(StateAgencyID As Integer, AsOf As Date) As List(Of RegionalAreaTransport)

        ''' <summary>What became of the queued communication: when and how it was sent, the dialer's answer and the document sent; Nothing when there is no such communication.</summary>
        <OperationContract()>
        Function GetCommunicationResultByID(CommunicationQueueID As Integer) As CommunicationResults

        ''' <summary>The card issue reasons, active or not.</summary>
        <OperationContract()>
        Function GetIssuedReasons() As List(Of ProxyService.IssuedReason)

        ''' <summary>Saves the clinic's monitoring record (a new one when ID is 0); returns its ID.</summary>
        <OperationContract()>
        Function SaveClinicMonitoring(Monitoring As ClinicMonitoring) As Integer

    End Interface

End Namespace
