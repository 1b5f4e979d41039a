''' <summary>
''' Stand-in for the common service: checked-out clinics from the store, a TCP check of a server,
''' uploaded text files read from the UploadedDirectory folder, and state agencies and Phalcon
''' messages kept in the store.
''' </summary>
Public Class CommonService
    Implements ICommonDataService

    Public Function GetAllCheckoutedClinicIDs() As String Implements ICommonDataService.GetAllCheckoutedClinicIDs
        Return String.Join(",", New DataSyncService().GetCheckouts().SelectMany(Function(c) If(c.ClinicCheckouts, New List(Of ClinicCheckout))).Select(Function(cc) cc.ClinicID).Distinct().OrderBy(Function(id) id))
    End Function

    Public Function IsServerAvailable(Server As String, Port As Integer, Timeout As Integer) As Boolean Implements ICommonDataService.IsServerAvailable
        Using client As New Net.Sockets.TcpClient()
            Try
                Return client.ConnectAsync(Server, Port).Wait(Timeout)
            Catch ex As AggregateException
                Return False
            End Try
        End Using
    End Function

    Public Function ReadAllTextUpload(FileName As String, ByRef FileStream As String, ByRef ErrorDescription As String) As Boolean Implements ICommonDataService.ReadAllTextUpload
        Dim upload As String = Path.Combine(If(ConfigurationManager.AppSettings("UploadedDirectory"), ""), Path.GetFileName(FileName))
        If Not File.Exists(upload) Then
            ErrorDescription = "Uploaded file not found: " & FileName
            Return False
        End If
        FileStream = File.ReadAllText(upload)
        Return True
    End Function

    Public Function GetStateAgencies() As List(Of StateAgency) Implements ICommonDataService.GetStateAgencies
        ' Each state agency comes with its local agencies, each with its clinics, each clinic with its local agency (the
        ' signed-in user's clinic, Clinic.Current, is one of these and pages read its LocalAgency.StateAgencyID).
        Dim states = Table(Of StateAgency).All()
        For Each state In states
            state.LocalAgencies = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = state.ID)
            For Each local In state.LocalAgencies
                local.Clinics = Table(Of Clinic).Where(Function(c) c.LocalAgencyID = local.ID).Select(AddressOf WithLocalAgency).ToList()
            Next
        Next
        Return states
    End Function

    Public Function GetPhalconMessages(MessageControlID As String) As List(Of PhalconMessage) Implements ICommonDataService.GetPhalconMessages
        Return Table(Of PhalconMessage).Where(Function(m) m.MessageControlID = MessageControlID)
    End Function

    ' Call list criteria and counties
    Public Function GetCallListCriterias() As List(Of CallListCriteria) Implements ICommonDataService.GetCallListCriterias
        Return Table(Of CallListCriteria).All()
    End Function

    Public Function SaveCallListCriteria(Criteria As CallListCriteria) As Integer Implements ICommonDataService.SaveCallListCriteria
        Return Table(Of CallListCriteria).Save(Criteria)
    End Function

    Public Function GetCounties() As List(Of County) Implements ICommonDataService.GetCounties
        Return Table(Of County).All()
    End Function

    Public Function SaveCommentThread(CommentThread As CommentThread) As Integer Implements ICommonDataService.SaveCommentThread
        Return Table(Of CommentThread).Save(CommentThread)
    End Function

    Public Function SaveComments(Comments As List(Of Comment)) As List(Of Integer) Implements ICommonDataService.SaveComments
        Return Comments.Select(Function(c) Table(Of Comment).Save(c)).ToList()
    End Function

    Public Function GetComments(CommentThreadID As Integer) As List(Of Comment) Implements ICommonDataService.GetComments
        Return Table(Of Comment).Where(Function(c) c.CommentThreadID = CommentThreadID)
    End Function


    Private Shared Function MatchingIssues(c As CustomerServiceIssueSearchCriteria) As List(Of CustomerServiceIssue)
        Return Table(Of CustomerServiceIssue).Where(Function(i) (Not c.IssueID.HasValue OrElse i.ID = c.IssueID.Value) AndAlso (c.ShowConfidentialIssues OrElse Not i.IsConfidential) AndAlso
            (Not c.IssueCreationStartDate.HasValue OrElse i.IssueCreatedDate >= c.IssueCreationStartDate.Value) AndAlso (Not c.IssueCreationEndDate.HasValue OrElse i.IssueCreatedDate <= c.IssueCreationEndDate.Value) AndAlso
            (Not c.IncidentStartDate.HasValue OrElse i.IncidentDate >= c.IncidentStartDate.Value) AndAlso (Not c.IncidentEndDate.HasValue OrElse i.IncidentDate <= c.IncidentEndDate.Value) AndAlso
            (Not c.TargetResolutionStartDate.HasValue OrElse i.TargetResolutionDate.GetValueOrDefault() >= c.TargetResolutionStartDate.Value) AndAlso (Not c.TargetResolutionEndDate.HasValue OrElse i.TargetResolutionDate.GetValueOrDefault() <= c.TargetResolutionEndDate.Value) AndAlso
            (Not c.ResolutionDate.HasValue OrElse i.ResolutionDate.GetValueOrDefault() = c.ResolutionDate.Value) AndAlso (Not c.ResolutionReasonID.HasValue OrElse i.lkCustomerServiceIssueResolutionTypeID.GetValueOrDefault() = c.ResolutionReasonID.Value) AndAlso
            (Not c.IssueTypeID.HasValue OrElse i.lkCustomerServiceIssueTypeID = c.IssueTypeID.Value) AndAlso (Not c.IssueStatusID.HasValue OrElse i.ctCustomerServiceIssueStatusID = c.IssueStatusID.Value))
    End Function
    Public Sub RestartBatchProcessGroup(BatchGroupID As Integer, FormulaSupplierID As Integer) Implements ICommonDataService.RestartBatchProcessGroup
        For Each g In Table(Of BatchProcessGroup).Where(Function(x) x.BatchGroupID.GetValueOrDefault() = BatchGroupID)
            g.ProcessStartDateTime = Date.Now
            g.ProcessEndDateTime = Nothing
            g.IsCurrentlyRunning = True
        Next
    End Sub

    Public Function GetFtpConfig(FtpConfigTypeID As Integer) As FtpConfig Implements ICommonDataService.GetFtpConfig
        Return Table(Of FtpConfig).Where(Function(c) c.FtpConfigTypeID = FtpConfigTypeID AndAlso Not c.FormulaSupplierID.HasValue).FirstOrDefault()
    End Function

    Public Function GetFtpConfigByFormulaSupplierID(FormulaSupplierID As Integer) As FtpConfig Implements ICommonDataService.GetFtpConfigByFormulaSupplierID
        Return Table(Of FtpConfig).Where(Function(c) c.FormulaSupplierID.GetValueOrDefault() = FormulaSupplierID).FirstOrDefault()
    End Function

    Public Function SaveFtpConfig(Config As FtpConfig) As Integer Implements ICommonDataService.SaveFtpConfig
        If Not String.IsNullOrEmpty(Config.Password) Then Config.PasswordE = Text.Encoding.UTF8.GetBytes(Config.Password)
        Return Table(Of FtpConfig).Save(Config)
    End Function

    Public Function GetCustomerServiceIssueByID(ID As Integer) As CustomerServiceIssue Implements ICommonDataService.GetCustomerServiceIssueByID
        Dim issue = Table(Of CustomerServiceIssue).Find(ID)
        ' The issue comes back with its assignment and parties, found by the IDs stored on it.
        If issue IsNot Nothing Then
            issue.CustomerServiceIssueAssignment = If(issue.CustomerServiceIssueAssignmentID.HasValue, Table(Of CustomerServiceIssueAssignment).Find(issue.CustomerServiceIssueAssignmentID.Value), Nothing)
            issue.CustomerServiceIssueComplainer = If(issue.CustomerServiceIssuePartyComplainerID.HasValue, Table(Of CustomerServiceIssueParty).Find(issue.CustomerServiceIssuePartyComplainerID.Value), Nothing)
            issue.CustomerServiceIssueComplainee = If(issue.CustomerServiceIssuePartyComplainteeID.HasValue, Table(Of CustomerServiceIssueParty).Find(issue.CustomerServiceIssuePartyComplainteeID.Value), Nothing)
        End If
        Return issue
    End Function

    Public Function InsertOrUpdateCustomerServiceIssue(Issue As CustomerServiceIssue) As CustomerServiceIssue Implements ICommonDataService.InsertOrUpdateCustomerServiceIssue
        If Issue.ID = 0 AndAlso Issue.IssueCreatedDate = Date.MinValue Then Issue.IssueCreatedDate = Date.Today
        Table(Of CustomerServiceIssue).Save(Issue)
        Return Issue
    End Function

    Public Function SearchCustomerServiceIssues(Criteria As CustomerServiceIssueSearchCriteria) As List(Of CustomerServiceIssue) Implements ICommonDataService.SearchCustomerServiceIssues
        Dim rows = MatchingIssues(Criteria).Skip(Math.Max(Criteria.StartRecord - 1, 0))
        Return If(Criteria.RecordsPerPage > 0, rows.Take(Criteria.RecordsPerPage), rows).ToList()
    End Function

    Public Function GetCustomerServiceIssueCount(Criteria As CustomerServiceIssueSearchCriteria) As Integer Implements ICommonDataService.GetCustomerServiceIssueCount
        Return MatchingIssues(Criteria).Count
    End Function

    Public Function GetAppUserByID(AppUserID As Integer) As AppUser Implements ICommonDataService.GetAppUserByID
        Return Table(Of AppUser).Find(AppUserID)
    End Function

    Public Function GetVendorOnlyByWicID(WicID As String) As Vendor Implements ICommonDataService.GetVendorOnlyByWicID
        Return Table(Of Vendor).Where(Function(v) v.WicId = WicID).FirstOrDefault()
    End Function

    Public Function GetAppRoles() As List(Of AppRole) Implements ICommonDataService.GetAppRoles
        Return Table(Of AppRole).All()
    End Function

    Public Function GetSystemConfiguration() As SystemConfiguration Implements ICommonDataService.GetSystemConfiguration
        Return If(Table(Of SystemConfiguration).All().FirstOrDefault(), New SystemConfiguration())
    End Function

    Public Function SaveSystemConfiguration(Configuration As SystemConfiguration) As SystemConfiguration Implements ICommonDataService.SaveSystemConfiguration
        Configuration.LastUpdatedDate = Date.Now
        Table(Of SystemConfiguration).Save(Configuration)
        Return Configuration
    End Function

    ''' <summary>The lookup lists, each the rows kept of its type (code table or saved record); empty for a type none are kept of.</summary>
    Public Function GetConfiguration() As Tormevo.Model.Configuration Implements ICommonDataService.GetConfiguration
        Dim config As New Tormevo.Model.Configuration()
        For Each p In GetType(Tormevo.Model.Configuration).GetProperties().Where(Function(x) x.CanWrite AndAlso x.PropertyType.IsGenericType)
            Dim item As Type = p.PropertyType.GetGenericArguments()(0)
            Dim table As Type = If(GetType(Lookup.LookupBase).IsAssignableFrom(item), GetType(LookupTable(Of )), If(GetType(ModelBase).IsAssignableFrom(item), GetType(Table(Of )), Nothing))
            Dim rows As Object = If(table Is Nothing, Nothing, table.MakeGenericType(item).GetMethod("All", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing))
            If rows IsNot Nothing AndAlso Not p.PropertyType.IsAssignableFrom(rows.GetType()) Then rows = Nothing
            p.SetValue(config, If(rows, Activator.CreateInstance(GetType(List(Of )).MakeGenericType(p.PropertyType.GetGenericArguments()))))
        Next
        Return config
    End Function

    ''' <summary>The clinic with its working days and default hours of operation (empty lists when none are kept).</summary>
    Public Function GetClinic(ClinicID As Integer) As Clinic Implements ICommonDataService.GetClinic
        Dim found = Table(Of Clinic).Find(ClinicID)
        If found IsNot Nothing Then
            If found.WorkingDays Is Nothing Then found.WorkingDays = New List(Of DayOfWeek)
            If found.DefaultHoursOfOperation Is Nothing Then found.DefaultHoursOfOperation = New List(Of ClinicDefaultHoursOfOperation)
        End If
        Return found
    End Function

    Public Function SaveClinic(Clinic As Clinic) As Integer Implements ICommonDataService.SaveClinic
        Return Table(Of Clinic).Save(Clinic)
    End Function

    Public Function GetClinics() As List(Of Clinic) Implements ICommonDataService.GetClinics
        Return Table(Of Clinic).All()
    End Function

    Public Function GetLocalAgencies() As List(Of LocalAgency) Implements ICommonDataService.GetLocalAgencies
        Return Table(Of LocalAgency).All()
    End Function

    Public Function GetAllClinics() As List(Of Clinic) Implements ICommonDataService.GetAllClinics
        Return Table(Of Clinic).All()
    End Function

    Public Function GetWICElementRanges() As List(Of WICElementRangeValidation) Implements ICommonDataService.GetWICElementRanges
        Return Table(Of WICElementRangeValidation).All()
    End Function

    ' Food-benefit and M-O operations
    Public Function GetOutreachOrganizationToClinics(ID As Integer, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of OutreachOrganizationToClinic) Implements ICommonDataService.GetOutreachOrganizationToClinics
        ' The local agencies and clinics the organization (ID) serves, as last saved; LocalAgencyID narrows them to a local agency,
        ' ClinicID to a clinic (0: the agency-level links).
        Dim links As List(Of OutreachOrganizationToClinic) = Nothing
        If Not s_OutreachServedBy.TryGetValue(ID, links) Then Return New List(Of OutreachOrganizationToClinic)
        Return links.Where(Function(l) (Not LocalAgencyID.HasValue OrElse l.LocalAgencyID = LocalAgencyID.Value) AndAlso (Not ClinicID.HasValue OrElse l.ClinicID = ClinicID.Value)).ToList()
    End Function

    Public Function GetOutreachOrganizationByID(OutreachOrganizationID As Integer) As OutreachOrganization Implements ICommonDataService.GetOutreachOrganizationByID
        Return Table(Of OutreachOrganization).Find(OutreachOrganizationID)
    End Function

    Public Function GetOutreachOrganizationTypes() As List(Of Lookup.OutreachOrganizationType) Implements ICommonDataService.GetOutreachOrganizationTypes
        Return LookupTable(Of Lookup.OutreachOrganizationType).All()
    End Function

    Public Function SearchOutreachOrganization(OutreachOrganizationID As Integer?, NullableOutreachOrganizationTypeID As Integer?, Name As String, ID As Integer, AgencyItem As List(Of Integer), ClinicItem As List(Of Integer)) As List(Of OutreachOrganizationSearchResults) Implements ICommonDataService.SearchOutreachOrganization
        ' By ID, type and name start; serving the state agency (ID) and, when any are chosen, one of the local agencies
        ' (AgencyItem) or clinics (ClinicItem).
        Dim agencies = If(AgencyItem, New List(Of Integer)), clinics = If(ClinicItem, New List(Of Integer))
        Dim serves = Function(l As OutreachOrganizationToClinic) (l.StateAgencyID = ID OrElse If(Table(Of LocalAgency).Find(l.LocalAgencyID)?.StateAgencyID, 0) = ID) AndAlso
            ((agencies.Count = 0 AndAlso clinics.Count = 0) OrElse (l.ClinicID = 0 AndAlso agencies.Contains(l.LocalAgencyID)) OrElse clinics.Contains(l.ClinicID))
        Dim linked = s_OutreachServedBy.Where(Function(e) e.Value.Any(serves)).Select(Function(e) e.Key).ToList()
        Return Table(Of OutreachOrganization).Where(Function(o) linked.Contains(o.ID) AndAlso
            (Not OutreachOrganizationID.HasValue OrElse o.ID = OutreachOrganizationID.Value) AndAlso
            (Not NullableOutreachOrganizationTypeID.HasValue OrElse o.lkOutreachOrganizationTypeID = NullableOutreachOrganizationTypeID.Value) AndAlso
            (String.IsNullOrEmpty(Name) OrElse If(o.Name, "").StartsWith(Name, StringComparison.OrdinalIgnoreCase))).
            Select(Function(o) New OutreachOrganizationSearchResults With {.OutreachOrganizationID = o.ID, .Name = o.Name, .OutreachOrganizationTypeID = o.lkOutreachOrganizationTypeID}).ToList()
    End Function

    Public Function GetOutreachOrganizationSiteByID(ID As Integer) As OutreachOrganizationSite Implements ICommonDataService.GetOutreachOrganizationSiteByID
        Return Table(Of OutreachOrganizationSite).Find(ID)
    End Function

    Public Function GetNavPages() As IList(Of NavPage) Implements ICommonDataService.GetNavPages
        ' Each page comes with its module, found by NavModuleID (a page of no module, such as the shell's fixed entries, has none).
        Dim pages = Table(Of NavPage).All()
        For Each page In pages.Where(Function(p) p.NavModule Is Nothing AndAlso p.NavModuleID.HasValue)
            page.NavModule = LookupTable(Of Lookup.NavModule).Find(page.NavModuleID)
        Next
        Return pages
    End Function

    ''' <summary>Every dashboard group with its links (as the edit dashboard screens show and save them).</summary>
    Public Function GetAllNavDashboardGroups() As List(Of NavDashboardGroup) Implements ICommonDataService.GetAllNavDashboardGroups
        Dim groups = Table(Of NavDashboardGroup).All()
        For Each g In groups
            Dim groupID = g.ID
            g.NavDashboardItems = Table(Of NavDashboardItem).Where(Function(i) i.NavDashboardGroupID = groupID).OrderBy(Function(i) i.DisplayOrder).ToList()
        Next
        Return groups
    End Function

    Public Function GetOrganization(OrganizationID As Integer) As Organization Implements ICommonDataService.GetOrganization
        Return Table(Of Organization).Find(OrganizationID)
    End Function

    Public Function DeleteNewsbyId(ID As Integer) As Boolean Implements ICommonDataService.DeleteNewsbyId
        Return Table(Of News).Remove(ID)
    End Function

    Public Function GetNewsbyId(NewsId As Integer) As News Implements ICommonDataService.GetNewsbyId
        Return Table(Of News).Find(NewsId)
    End Function

    Public Function SearchOutreachCampaigns(SearchCriteria As OutreachCampaignSearchCriteria) As List(Of OutreachCampaign) Implements ICommonDataService.SearchOutreachCampaigns
        ' Name and description by their start, from the start date on, at the state agency and, when any are chosen,
        ' at one of the local agencies or clinics.
        Dim c = SearchCriteria
        Return Table(Of OutreachCampaign).Where(Function(o) (String.IsNullOrEmpty(c.Name) OrElse If(o.Name, "").StartsWith(c.Name, StringComparison.OrdinalIgnoreCase)) AndAlso
            (String.IsNullOrEmpty(c.Description) OrElse If(o.Description, "").StartsWith(c.Description, StringComparison.OrdinalIgnoreCase)) AndAlso
            (Not c.StartDate.HasValue OrElse o.StartDate.GetValueOrDefault() >= c.StartDate.Value) AndAlso
            (Not c.StateAgencyID.HasValue OrElse o.StateAgencyID.GetValueOrDefault() = c.StateAgencyID) AndAlso
            (If(c.LocalAgencyIDs, New List(Of Integer)).Count = 0 OrElse c.LocalAgencyIDs.Contains(o.LocalAgencyID.GetValueOrDefault())) AndAlso
            (If(c.ClinicIDs, New List(Of Integer)).Count = 0 OrElse c.ClinicIDs.Contains(o.ClinicID.GetValueOrDefault())))
    End Function

    ' Appointments, clinic hours and calendar operations
    Public Function AddOrUpdateToCommunicationQueue(Queue As CommunicationQueue) As Integer Implements ICommonDataService.AddOrUpdateToCommunicationQueue
        Return Table(Of CommunicationQueue).Save(Queue)
    End Function

    Public Function AddOrUpdateToCommunicationQueueResults(Queue As CommunicationQueue, DocumentXaml As String) As Boolean Implements ICommonDataService.AddOrUpdateToCommunicationQueueResults
        SentCommunicationDocuments(Table(Of CommunicationQueue).Save(Queue)) = DocumentXaml
        Return True
    End Function

    Public Function GetCommunicationTemplate(CommunicationTypeID As Integer, TemplateTypeID As Integer) As CommunicationTemplate Implements ICommonDataService.GetCommunicationTemplate
        Return Table(Of CommunicationTemplate).Where(Function(t) t.CommunicationTypeID = CommunicationTypeID AndAlso t.ctCommunicationTemplateTypeID = TemplateTypeID).FirstOrDefault()
    End Function

    Public Function GetPrintLabelTypes() As List(Of Lookup.PrintLabelType) Implements ICommonDataService.GetPrintLabelTypes
        Return LookupTable(Of Lookup.PrintLabelType).All()
    End Function

    Public Function GetCommunicationTypesByClinicID(ClinicID As Integer) As List(Of CommunicationType) Implements ICommonDataService.GetCommunicationTypesByClinicID
        Return Table(Of CommunicationType).Where(Function(t) Not t.ClinicID.HasValue OrElse t.ClinicID.Value = ClinicID)
    End Function

    Public Function GetCommunicationTemplateByID(ID As Integer) As CommunicationTemplate Implements ICommonDataService.GetCommunicationTemplateByID
        Return Table(Of CommunicationTemplate).Find(ID)
    End Function

    Public Function GetCommunicationTemplatesByTemplateEnumID(TemplateEnumID As Integer, CommunicationTypeID As Integer) As List(Of CommunicationTemplate) Implements ICommonDataService.GetCommunicationTemplatesByTemplateEnumID
        Return Table(Of CommunicationTemplate).Where(Function(t) t.TemplateEnumID = TemplateEnumID AndAlso t.CommunicationTypeID = CommunicationTypeID)
    End Function

    Public Function GetCommunicationTemplateContents(CommunicationTemplateID As Integer) As List(Of CommunicationTemplateContent) Implements ICommonDataService.GetCommunicationTemplateContents
        Return Table(Of CommunicationTemplateContent).Where(Function(c) c.CommunicationTemplateID = CommunicationTemplateID)
    End Function

    Public Function AddOrUpdateCommunicationTemplate(Template As CommunicationTemplate, Content As CommunicationTemplateContent) As Integer Implements ICommonDataService.AddOrUpdateCommunicationTemplate
        Dim id As Integer = Table(Of CommunicationTemplate).Save(Template)
        Content.CommunicationTemplateID = id
        If Content.ID = 0 Then
            Dim existing = GetCommunicationTemplateContents(id).FirstOrDefault(Function(c) c.lkLanguageReadID = Content.lkLanguageReadID)
            If existing IsNot Nothing Then Content.ID = existing.ID
        End If
        Table(Of CommunicationTemplateContent).Save(Content)
        Return id
    End Function

    ' Stored files of scanned documents and signatures
    ''' <summary>Files kept by file name (case-insensitive).</summary>
    Private Shared ReadOnly StoredFiles As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The IDs of each staff event's scanned documents.</summary>
    Private Shared ReadOnly StaffEventDocuments As New System.Collections.Concurrent.ConcurrentDictionary(Of Integer, List(Of Integer))

    Public Function SaveStoredFile(FileName As String, Content As Byte()) As Boolean Implements ICommonDataService.SaveStoredFile
        StoredFiles(FileName) = Content
        Return True
    End Function

    Public Function GetStoredFile(FileName As String) As Byte() Implements ICommonDataService.GetStoredFile
        Dim Content As Byte() = Nothing
        StoredFiles.TryGetValue(FileName, Content)
        Return Content
    End Function

    Public Function SaveStaffEventScannedDocuments(StaffEventID As Integer, Documents As List(Of ScannedDocument)) As Boolean Implements ICommonDataService.SaveStaffEventScannedDocuments
        If Documents Is Nothing Then Return False
        For Each d In Documents
            Table(Of ScannedDocument).Save(d)
        Next
        StaffEventDocuments(StaffEventID) = Documents.Select(Function(d) d.ID).ToList()
        Return True
    End Function

    Public Function GetActiveAppUsersByClinicID(ClinicID As Integer) As List(Of AppUser) Implements ICommonDataService.GetActiveAppUsersByClinicID
        Dim userIDs = Table(Of AppUserAppRoleClinic).Where(Function(r) r.ClinicID.GetValueOrDefault() = ClinicID).Select(Function(r) r.AppUserID).ToList()
        Return Table(Of AppUser).Where(Function(u) u.IsActive AndAlso userIDs.Contains(u.ID))
    End Function

    Public Function SaveWICStaff(Staff As WICStaff) As WICStaff Implements ICommonDataService.SaveWICStaff
        Table(Of WICStaff).Save(Staff)
        Return Staff
    End Function

    Public Sub DeleteWICStaff(WICStaffID As Integer) Implements ICommonDataService.DeleteWICStaff
        Table(Of WICStaff).Remove(WICStaffID)
    End Sub

    ''' <summary>The mail goes to the outbox kept in the store: no mail relay stands behind this server.</summary>
    Public Function SendMail(Message As Tormevo.Framework.Network.SerializeableMailMessage) As Boolean Implements ICommonDataService.SendMail
        Outbox.Enqueue(Message)
        Return True
    End Function

    Public Sub AutodialFamilies(StateAgencyID As Integer, FamilyIDs As List(Of Integer)) Implements ICommonDataService.AutodialFamilies
        For Each familyID In FamilyIDs
            DialQueue.Enqueue(Tuple.Create(StateAgencyID, familyID))
        Next
    End Sub

    Public Function GetAutomatedProcessingTasks() As List(Of AutomatedProcessingTask) Implements ICommonDataService.GetAutomatedProcessingTasks
        Return Table(Of AutomatedProcessingTask).All()
    End Function

    Public Function SaveAutomatedProcessingTask(Task As AutomatedProcessingTask) As Integer Implements ICommonDataService.SaveAutomatedProcessingTask
        Return Table(Of AutomatedProcessingTask).Save(Task)
    End Function

    Public Function GetBatchProcessGroups() As List(Of BatchProcessGroup) Implements ICommonDataService.GetBatchProcessGroups
        Return Table(Of BatchProcessGroup).All()
    End Function

    Public Function GetBatchGroup(ID As Integer) As Lookup.BatchGroup Implements ICommonDataService.GetBatchGroup
        Dim group As Lookup.BatchGroup = Nothing
        BatchGroupRecords.TryGetValue(ID, group)
        Return group
    End Function

    Public Sub SaveBatchGroup(Group As Lookup.BatchGroup) Implements ICommonDataService.SaveBatchGroup
        BatchGroupRecords(Group.ID) = Group
    End Sub

    Public Function SaveWICTask(Task As WICTask) As Integer Implements ICommonDataService.SaveWICTask
        Return Table(Of WICTask).Save(Task)
    End Function

    Public Function CloseWICTasks(VendorID As Integer?, CustomerServiceIssueID As Integer?, WICTaskTypeID As Integer, ClosedStatusID As Integer) As Integer Implements ICommonDataService.CloseWICTasks
        Dim open = Table(Of WICTask).Where(Function(t) t.WICTaskTypeID = WICTaskTypeID AndAlso t.WICTaskStatusID <> ClosedStatusID AndAlso
            (Not VendorID.HasValue OrElse Nullable.Equals(t.VendorID, VendorID)) AndAlso
            (Not CustomerServiceIssueID.HasValue OrElse t.CustomerServiceIssueID = CustomerServiceIssueID.Value))
        For Each task In open
            task.WICTaskStatusID = ClosedStatusID
            task.CompletionDate = Date.Today
        Next
        Return open.Count
    End Function

    ''' <summary>The IDs of each monitoring functional area's tasks, by area ID.</summary>
    Private Shared ReadOnly s_FunctionalAreaTasks As New ConcurrentDictionary(Of Integer, List(Of Integer))

    Public Function GetClinicMonitoringsByClinicID(ClinicID As Integer) As List(Of ClinicMonitoring) Implements ICommonDataService.GetClinicMonitoringsByClinicID
        Return Table(Of ClinicMonitoring).Where(Function(m) m.ClinicID = ClinicID)
    End Function

    Public Function GetClinicMonitoringsByLocalAgencyID(LocalAgencyID As Integer) As List(Of ClinicMonitoring) Implements ICommonDataService.GetClinicMonitoringsByLocalAgencyID
        Return Table(Of ClinicMonitoring).Where(Function(m) m.LocalAgencyID = LocalAgencyID)
    End Function

    Public Function GetAllMonitoringFunctionalAreas() As List(Of MonitoringFunctionalArea) Implements ICommonDataService.GetAllMonitoringFunctionalAreas
        Return Table(Of MonitoringFunctionalArea).All()
    End Function

    Public Function SaveMonitoringFunctionalArea(Area As MonitoringFunctionalArea, Tasks As List(Of ClinicMonitoringTask)) As Integer Implements ICommonDataService.SaveMonitoringFunctionalArea
        Dim id = Table(Of MonitoringFunctionalArea).Save(Area)
        s_FunctionalAreaTasks(id) = If(Tasks, New List(Of ClinicMonitoringTask)).Select(Function(t) Table(Of ClinicMonitoringTask).Save(t)).ToList()
        Return id
    End Function

    Public Function GetClinicMonitoringTasksByFunctionalArea(MonitoringFunctionalAreaID As Integer) As List(Of ClinicMonitoringTask) Implements ICommonDataService.GetClinicMonitoringTasksByFunctionalArea
        Dim ids As List(Of Integer) = Nothing
        If Not s_FunctionalAreaTasks.TryGetValue(MonitoringFunctionalAreaID, ids) Then Return New List(Of ClinicMonitoringTask)
        Return ids.Select(Function(i) Table(Of ClinicMonitoringTask).Find(i)).Where(Function(t) t IsNot Nothing).ToList()
    End Function

    Public Function DeleteMonitoringFunctionalArea(ID As Integer) As Boolean Implements ICommonDataService.DeleteMonitoringFunctionalArea
        Dim ids As List(Of Integer) = Nothing
        If s_FunctionalAreaTasks.TryRemove(ID, ids) Then ids.ForEach(Sub(i) Table(Of ClinicMonitoringTask).Remove(i))
        Return Table(Of MonitoringFunctionalArea).Remove(ID)
    End Function

    Public Function DeleteClinicMonitoringTask(ID As Integer) As Boolean Implements ICommonDataService.DeleteClinicMonitoringTask
        Return Table(Of ClinicMonitoringTask).Remove(ID)
    End Function

    Public Function GetLocalAgencyMonitoringSWOT(LocalAgencyMonitoringID As Integer) As LocalAgencyMonitoringSWOT Implements ICommonDataService.GetLocalAgencyMonitoringSWOT
        Return Table(Of LocalAgencyMonitoringSWOT).Where(Function(s) s.LocalAgencyMonitoringID = LocalAgencyMonitoringID).FirstOrDefault()
    End Function

    Public Function SaveLocalAgencyMonitoringSWOT(SWOT As LocalAgencyMonitoringSWOT) As Integer Implements ICommonDataService.SaveLocalAgencyMonitoringSWOT
        Return Table(Of LocalAgencyMonitoringSWOT).Save(SWOT)
    End Function

    Public Function InsertOrUpdateCustomerServiceIssueAssignment(Assignment As CustomerServiceIssueAssignment) As CustomerServiceIssueAssignment Implements ICommonDataService.InsertOrUpdateCustomerServiceIssueAssignment
        Assignment.LastModifiedDate = Date.Now
        Table(Of CustomerServiceIssueAssignment).Save(Assignment)
        Return Assignment
    End Function

    Public Function SaveCustomerServiceIssueParty(Party As CustomerServiceIssueParty) As CustomerServiceIssueParty Implements ICommonDataService.SaveCustomerServiceIssueParty
        Table(Of CustomerServiceIssueParty).Save(Party)
        Return Party
    End Function

    Public Function GetCommunicationTypeByID(ID As Integer) As CommunicationType Implements ICommonDataService.GetCommunicationTypeByID
        Return Table(Of CommunicationType).Find(ID)
    End Function

    Public Function GetAllCommunicationFunctionalAreas() As List(Of CommunicationFunctionalArea) Implements ICommonDataService.GetAllCommunicationFunctionalAreas
        Return Table(Of CommunicationFunctionalArea).All()
    End Function
    Public Function GetUnsentCommunicationQueue() As List(Of CommunicationQueue) Implements ICommonDataService.GetUnsentCommunicationQueue
        Return Table(Of CommunicationQueue).Where(Function(q) Not q.CommunicationSent).ToList()
    End Function

    ''' <summary>Whether the news is posted for one of the levels asked (0 for a level not asked).</summary>
    Private Shared Function IsPostedFor(Item As News, StateID As Integer, LAID As Integer, ClinicID As Integer) As Boolean
        Return (StateID > 0 AndAlso Item.StateID.GetValueOrDefault() = StateID) OrElse
               (LAID > 0 AndAlso Item.LAID.GetValueOrDefault() = LAID) OrElse
               (ClinicID > 0 AndAlso Item.ClinicID.GetValueOrDefault() = ClinicID)
    End Function

    Public Function GetDashboardNewsList(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News) Implements ICommonDataService.GetDashboardNewsList
        Return GetAllUnexpiredNews(StateID, LAID, ClinicID).Where(Function(n) n.EffectiveDate <= Date.Today).
            OrderBy(Function(n) n.PriorityID).ThenByDescending(Function(n) n.EffectiveDate).ToList()
    End Function

    Public Function GetAllUnexpiredNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News) Implements ICommonDataService.GetAllUnexpiredNews
        Return Table(Of News).Where(Function(n) IsPostedFor(n, StateID, LAID, ClinicID) AndAlso n.ExpirationDate >= Date.Today)
    End Function

    Public Function GetAllNews(StateID As Integer, LAID As Integer, ClinicID As Integer) As List(Of News) Implements ICommonDataService.GetAllNews
        Return Table(Of News).Where(Function(n) IsPostedFor(n, StateID, LAID, ClinicID))
    End Function

    Public Function SaveNews(Item As News) As Integer Implements ICommonDataService.SaveNews
        Return Table(Of News).Save(Item)
    End Function

    ''' <summary>
    ''' Every group with its stored links in display order. The stand-in keeps no permissions, so
    ''' every user at every location sees every group.
    ''' </summary>
    Public Function GetNavDashboardGroupsForUser(AppUserID As Integer, StateAgencyID As Integer?, LocalAgencyID As Integer?, ClinicID As Integer?) As List(Of NavDashboardGroup) Implements ICommonDataService.GetNavDashboardGroupsForUser
        Return GetAllNavDashboardGroups()
    End Function

    Public Function SaveNavDashboardGroup(Group As NavDashboardGroup) As Integer Implements ICommonDataService.SaveNavDashboardGroup
        Return Table(Of NavDashboardGroup).Save(Group)
    End Function

    Public Sub DeleteNavDashboardGroup(ID As Integer) Implements ICommonDataService.DeleteNavDashboardGroup
        For Each i In Table(Of NavDashboardItem).Where(Function(_I) _I.NavDashboardGroupID = ID)
            Table(Of NavDashboardItem).Remove(i.ID)
        Next
        Table(Of NavDashboardGroup).Remove(ID)
    End Sub

    Public Function SaveNavDashboardItem(Item As NavDashboardItem) As Integer Implements ICommonDataService.SaveNavDashboardItem
        Return Table(Of NavDashboardItem).Save(Item)
    End Function

    Public Sub DeleteNavDashboardItem(ID As Integer) Implements ICommonDataService.DeleteNavDashboardItem
        Table(Of NavDashboardItem).Remove(ID)
    End Sub

    Public Function GetReports() As List(Of Reports) Implements ICommonDataService.GetReports
        Dim reports = Table(Of Reports).All()
        For Each report In reports
            report.ReportType = Table(Of ReportType).Find(report.ReportTypeID)
        Next
        Return reports
    End Function

    Public Function SaveReports(Reports As List(Of Reports)) As Boolean Implements ICommonDataService.SaveReports
        Reports.ForEach(Sub(r) Table(Of Reports).Save(r))
        Return True
    End Function

    Public Function GetReportTypes() As List(Of ReportType) Implements ICommonDataService.GetReportTypes
        Return Table(Of ReportType).All()
    End Function

    Public Function GetRegionalArea(ID As Integer) As RegionalArea Implements ICommonDataService.GetRegionalArea
        Return Table(Of RegionalArea).Find(ID)
    End Function

    Public Function GetRegionalAreaClinics(ClinicID As Integer) As List(Of RegionalAreaClinic) Implements ICommonDataService.GetRegionalAreaClinics
        Return Table(Of RegionalAreaClinic).Where(Function(a) a.ClinicID = ClinicID)
    End Function

    ''' <summary>The local agencies and clinics each outreach organization serves, by organization ID.</summary>
    Private Shared ReadOnly s_OutreachServedBy As New ConcurrentDictionary(Of Integer, List(Of OutreachOrganizationToClinic))

    Private Shared Function SameText(A As String, B As String) As Boolean
        Return String.Equals(If(A, "").Trim(), If(B, "").Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function FindOutreachOrganizationsAtAddress(PhysicalAddress As Address, ExceptID As Integer) As List(Of OutreachOrganization) Implements ICommonDataService.FindOutreachOrganizationsAtAddress
        If PhysicalAddress Is Nothing Then Return New List(Of OutreachOrganization)
        Return Table(Of OutreachOrganization).Where(Function(o) o.ID <> ExceptID AndAlso o.CurrentPhysicalAddress IsNot Nothing AndAlso
                                                        SameText(o.CurrentPhysicalAddress.StreetAddress1, PhysicalAddress.StreetAddress1) AndAlso
                                                        SameText(o.CurrentPhysicalAddress.City, PhysicalAddress.City) AndAlso
                                                        SameText(o.CurrentPhysicalAddress.ZipCode, PhysicalAddress.ZipCode))
    End Function

    Public Function OutreachOrganizationNameExists(Name As String, ExceptID As Integer) As Boolean Implements ICommonDataService.OutreachOrganizationNameExists
        Return Table(Of OutreachOrganization).Where(Function(o) o.ID <> ExceptID AndAlso SameText(o.Name, Name)).Any()
    End Function

    Public Function SaveOutreachOrganization(Organization As OutreachOrganization, ServedAgenciesAndClinics As List(Of OutreachOrganizationToClinic)) As OutreachOrganization Implements ICommonDataService.SaveOutreachOrganization
        If Organization.OutreachOrganizationContactPersons IsNot Nothing Then Organization.OutreachOrganizationContactPersons.ForEach(Sub(c) Table(Of OutreachOrganizationContactPerson).Save(c))
        Dim id = Table(Of OutreachOrganization).Save(Organization)
        s_OutreachServedBy(id) = If(ServedAgenciesAndClinics, New List(Of OutreachOrganizationToClinic))
        Return Organization
    End Function

    Public Function DeleteOutreachOrganizationContactPerson(OutreachOrganizationID As Integer, ContactPersonID As Integer) As Boolean Implements ICommonDataService.DeleteOutreachOrganizationContactPerson
        Dim organization = Table(Of OutreachOrganization).Find(OutreachOrganizationID)
        If organization IsNot Nothing AndAlso organization.OutreachOrganizationContactPersons IsNot Nothing Then organization.OutreachOrganizationContactPersons.RemoveAll(Function(c) c.ID = ContactPersonID)
        Return Table(Of OutreachOrganizationContactPerson).Remove(ContactPersonID)
    End Function

    Public Function SaveOutreachOrganizationSite(Site As OutreachOrganizationSite) As OutreachOrganizationSite Implements ICommonDataService.SaveOutreachOrganizationSite
        If Site.OutreachOrganizationContactPersons IsNot Nothing Then Site.OutreachOrganizationContactPersons.ForEach(Sub(c) Table(Of OutreachOrganizationContactPerson).Save(c))
        Dim id = Table(Of OutreachOrganizationSite).Save(Site)
        If Site.PhysicalAddress IsNot Nothing Then SitePhysicalAddresses(id) = Site.PhysicalAddress
        Return Site
    End Function

    Public Function SavePotentialEligible(Data As PotentialEligible, DeletedIDs As List(Of Integer)) As Integer Implements ICommonDataService.SavePotentialEligible
        Dim details As List(Of PotentialEligibleDetail) = Data.PotentialEligibleDetail
        Data.PotentialEligibleDetail = Nothing
        Dim id As Integer = Table(Of PotentialEligible).Save(Data)
        If details IsNot Nothing Then
            For Each detail In details
                detail.PotentialEligibleID = id
            Next
            SavePotentialEligibleDetails(details)
        End If
        For Each detailID In DeletedIDs
            Table(Of PotentialEligibleDetail).Remove(detailID)
        Next
        Return id
    End Function

    Public Function SearchPotentialEligibleData(PotentialEligibleTypeID As Integer, StartDate As Date?, EndDate As Date?) As List(Of PotentialEligible) Implements ICommonDataService.SearchPotentialEligibleData
        Return Table(Of PotentialEligible).Where(Function(p) (PotentialEligibleTypeID = 0 OrElse p.PotentialEligibleTypeID = PotentialEligibleTypeID) AndAlso
                                                     (Not StartDate.HasValue OrElse p.TrackingDate >= StartDate.Value.Date) AndAlso
                                                     (Not EndDate.HasValue OrElse p.TrackingDate < EndDate.Value.Date.AddDays(1))).OrderBy(Function(p) p.TrackingDate).ToList()
    End Function

    Public Function DeletePotentialEligibleData(ID As Integer) As Boolean Implements ICommonDataService.DeletePotentialEligibleData
        For Each detail In Table(Of PotentialEligibleDetail).Where(Function(d) d.PotentialEligibleID = ID)
            Table(Of PotentialEligibleDetail).Remove(detail.ID)
        Next
        Return Table(Of PotentialEligible).Remove(ID)
    End Function

    Public Sub SavePotentialEligibleDetails(Details As List(Of PotentialEligibleDetail)) Implements ICommonDataService.SavePotentialEligibleDetails
        For Each detail In Details
            Table(Of PotentialEligibleDetail).Save(detail)
        Next
    End Sub

    ''' <summary>
    ''' The detail rows that pass the filter: each field given (not 0, Nothing or empty) must match. The
    ''' filter's county FIPS code is not matched: the rows hold a county ID.
    ''' </summary>
    Private Shared Function FilteredPotentialEligibleDetails(Filter As PotentialEligibleDetailFilter) As List(Of PotentialEligibleDetail)
        If Filter Is Nothing Then Return Table(Of PotentialEligibleDetail).All()
        Return Table(Of PotentialEligibleDetail).Where(Function(d) (Filter.PotentialEligibleID = 0 OrElse d.PotentialEligibleID = Filter.PotentialEligibleID) AndAlso
            (Filter.ExcludedIDs Is Nothing OrElse Not Filter.ExcludedIDs.Contains(d.ID)) AndAlso
            (Filter.WicCategoryID = 0 OrElse d.WICCategoryID = Filter.WicCategoryID) AndAlso
            (Filter.StateID = 0 OrElse d.StateID.Equals(Filter.StateID)) AndAlso
            (Filter.LocalAgencyID = 0 OrElse d.LocalAgencyID.Equals(Filter.LocalAgencyID)) AndAlso
            (Filter.ClinicID = 0 OrElse d.ClinicID.Equals(Filter.ClinicID)) AndAlso
            (String.IsNullOrEmpty(Filter.ZipCode) OrElse d.ZipCode = Filter.ZipCode OrElse (d.ZipCode & d.ZipCodePlus4).Replace("-", "") = Filter.ZipCode) AndAlso
            (String.IsNullOrEmpty(Filter.ZCTA) OrElse d.ZCTA = Filter.ZCTA) AndAlso
            (String.IsNullOrEmpty(Filter.CensusTract) OrElse d.CensusTract = Filter.CensusTract))
    End Function

    Public Function GetPotentialEligibleDetailPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As PotentialEligibleDetailFilter) As List(Of PotentialEligibleDetail) Implements ICommonDataService.GetPotentialEligibleDetailPage
        Return SortedBy(FilteredPotentialEligibleDetails(Filter), SortFields).Skip(StartRecord).Take(RecordCount).ToList()
    End Function

    Public Function GetPotentialEligibleDetailCount(Filter As PotentialEligibleDetailFilter) As Integer Implements ICommonDataService.GetPotentialEligibleDetailCount
        Return FilteredPotentialEligibleDetails(Filter).Count
    End Function

    Public Function SaveScannedDocument(Document As ScannedDocument) As Integer Implements ICommonDataService.SaveScannedDocument
        Return Table(Of ScannedDocument).Save(Document)
    End Function

    Public Function SaveOutreachCampaign(Campaign As OutreachCampaign) As Integer Implements ICommonDataService.SaveOutreachCampaign
        Return Table(Of OutreachCampaign).Save(Campaign)
    End Function

    Public Function CallSavePhalconData(PhalconData As String) As String Implements ICommonDataService.CallSavePhalconData
        If String.IsNullOrWhiteSpace(PhalconData) Then Return "The Phalcon request carries no demographic data."
        Table(Of PhalconMessage).Save(New PhalconMessage With {.Source = "TORMEVO", .Text = PhalconData})
        Return String.Empty
    End Function

    Public Function InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID As Integer, AutomatedProcessID As Integer) As Integer Implements ICommonDataService.InsertOrUpdateFormulaSupplierToAutomatedProcess
        Dim link As FormulaSupplierToAutomatedProcess = If(Table(Of FormulaSupplierToAutomatedProcess).Where(Function(l) l.AutomatedProcessID = AutomatedProcessID).FirstOrDefault(), New FormulaSupplierToAutomatedProcess With {.AutomatedProcessID = AutomatedProcessID})
        link.FormulaSupplierID = FormulaSupplierID
        Return Table(Of FormulaSupplierToAutomatedProcess).Save(link)
    End Function

    Public Function GetFormulaSupplierToAutomatedProcess(AutomatedProcessID As Integer) As FormulaSupplierToAutomatedProcess Implements ICommonDataService.GetFormulaSupplierToAutomatedProcess
        Return Table(Of FormulaSupplierToAutomatedProcess).Where(Function(l) l.AutomatedProcessID = AutomatedProcessID).FirstOrDefault()
    End Function

    Public Function GetColorSchemes() As List(Of ctColorScheme) Implements ICommonDataService.GetColorSchemes
        Return Table(Of ctColorScheme).All().OrderBy(Function(c) c.DisplayOrder).ToList()
    End Function

    Public Function LogResearchSearch(SearchID As String, FromDate As Date, ToDate As Date) As List(Of LogSearchResult) Implements ICommonDataService.LogResearchSearch
        Return Table(Of Log).Where(Function(l) (String.IsNullOrEmpty(SearchID) OrElse String.Equals(l.SearchID, SearchID, StringComparison.OrdinalIgnoreCase)) AndAlso
                                       l.CreatedDate.Date >= FromDate.Date AndAlso l.CreatedDate.Date <= ToDate.Date).
            Select(Function(l) New LogSearchResult With {.ID = l.ID, .SearchID = l.SearchID, .Title = l.Title, .CreatedDate = l.CreatedDate, .CreatedByAppUserID = l.CreatedByAppUserID}).ToList()
    End Function

    Public Function GetResearchLog(ID As Integer) As Log Implements ICommonDataService.GetResearchLog
        Return Table(Of Log).Find(ID)
    End Function

    Public Function GetWICElementThresholds() As List(Of WICElementThreshold) Implements ICommonDataService.GetWICElementThresholds
        Return Table(Of WICElementThreshold).All()
    End Function

    Public Function GetClinicFunctionOrders(ClinicID As Integer, StateAgencyID As Integer) As List(Of ClinicFunctionOrder) Implements ICommonDataService.GetClinicFunctionOrders
        Dim orders = Table(Of ClinicFunctionOrder).Where(Function(o) o.ClinicID = ClinicID AndAlso o.StateAgencyID = StateAgencyID).OrderBy(Function(o) o.DisplayOrder).ToList()
        For Each order In orders.Where(Function(o) o.NavPage Is Nothing)
            order.NavPage = Table(Of NavPage).Find(order.NavPageID)
        Next
        Return orders
    End Function

    Public Function GetReferenceTableSettings() As String Implements ICommonDataService.GetReferenceTableSettings
        Return ReferenceTableSettings.ToString()
    End Function

    ''' <summary>
    ''' The table's records as last saved; a code table not saved yet (lkState: Lookup.State, without its lk or ct prefix)
    ''' gives its lookup rows, a column for each of its plain properties.
    ''' </summary>
    Public Function GetReferenceTableRecords(TableName As String) As DataTable Implements ICommonDataService.GetReferenceTableRecords
        Dim kept As DataTable = Nothing
        If ReferenceTables.TryGetValue(TableName, kept) Then Return kept.Copy()
        Dim records As New DataTable(TableName)
        Dim lookupName = If(TableName.StartsWith("lk", StringComparison.OrdinalIgnoreCase) OrElse TableName.StartsWith("ct", StringComparison.OrdinalIgnoreCase), TableName.Substring(2), TableName)
        Dim lookupType = GetType(Lookup.LookupBase).Assembly.GetType("Tormevo.Model.Lookup." & lookupName, False, True)
        If lookupType Is Nothing OrElse Not GetType(Lookup.LookupBase).IsAssignableFrom(lookupType) Then Return records
        Dim columns = lookupType.GetProperties().Where(Function(p) p.CanRead AndAlso p.GetIndexParameters().Length = 0 AndAlso
                                                           (If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType).IsPrimitive OrElse {GetType(String), GetType(Date), GetType(Decimal)}.Contains(If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))).
                                                     OrderBy(Function(p) p.Name <> ReferenceTable.IDColumnName).ToList()
        columns.ForEach(Sub(p) records.Columns.Add(p.Name, If(Nullable.GetUnderlyingType(p.PropertyType), p.PropertyType)))
        Dim rows = CType(GetType(LookupTable(Of )).MakeGenericType(lookupType).GetMethod("All", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing), IEnumerable)
        For Each row In rows
            records.Rows.Add(columns.Select(Function(p) If(p.GetValue(row), DBNull.Value)).ToArray())
        Next
        records.AcceptChanges()
        Return records
    End Function

    Public Function GetReferenceTables() As List(Of ReferenceTable) Implements ICommonDataService.GetReferenceTables
        ' The code tables that hold rows and the tables saved through the editor; the stand-in keeps the edits and new rows of any of them.
        Dim codeTables = GetType(Lookup.LookupBase).Assembly.GetTypes().Where(Function(t) t.Namespace = "Tormevo.Model.Lookup" AndAlso Not t.IsAbstract AndAlso GetType(Lookup.LookupBase).IsAssignableFrom(t) AndAlso
            CType(GetType(LookupTable(Of )).MakeGenericType(t).GetMethod("All", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing), IList).Count > 0)
        Return codeTables.Select(Function(t) t.Name).Union(ReferenceTables.Keys, StringComparer.OrdinalIgnoreCase).OrderBy(Function(n) n).
            Select(Function(n) New ReferenceTable With {.TableName = n, .IsAllowAdd = True}).ToList()
    End Function

    Public Function SaveReferenceTableRecords(Table As DataTable) As Boolean Implements ICommonDataService.SaveReferenceTableRecords
        Dim kept = Table.Copy()
        kept.AcceptChanges()
        ReferenceTables(Table.TableName) = kept
        Return True
    End Function

    Public Function GetCommunicationTemplateFields() As List(Of CommunicationTemplateFields) Implements ICommonDataService.GetCommunicationTemplateFields
        Return Table(Of CommunicationTemplateFields).All()
    End Function

    Public Function GetCommunicationTemplateFieldHeaders() As List(Of CommunicationTemplateFieldHeader) Implements ICommonDataService.GetCommunicationTemplateFieldHeaders
        Return Table(Of CommunicationTemplateFieldHeader).All()
    End Function

    Public Function GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID(FunctionalAreaID As Integer) As List(Of CommunicationFunctionalAreaToCommunicationTemplateFields) Implements ICommonDataService.GetCommunicationFunctionalAreaToCommunicationTemplateFieldsByFunctionalAreaID
        Return Table(Of CommunicationFunctionalAreaToCommunicationTemplateFields).Where(Function(l) l.CommunicationFunctionalAreaID = FunctionalAreaID)
    End Function

    Public Function GetRegionalAreaAssociations(StateAgencyID As Integer, AsOf As Date) As List(Of RegionalAreaTransport) Implements ICommonDataService.GetRegionalAreaAssociations
        Dim agencyIDs = Table(Of LocalAgency).Where(Function(l) l.StateAgencyID = StateAgencyID).Select(Function(l) l.ID).ToList()
        Dim clinicIDs = Table(Of Clinic).Where(Function(c) agencyIDs.Contains(c.LocalAgencyID)).Select(Function(c) c.ID).ToList()
        Return Table(Of RegionalAreaClinic).Where(Function(a) clinicIDs.Contains(a.ClinicID) AndAlso a.EffectiveStartDate <= AsOf AndAlso (Not a.EffectiveEndDate.HasValue OrElse a.EffectiveEndDate.Value >= AsOf)).
            GroupBy(Function(a) a.RegionalAreaID).
            Select(Function(g)
                       Dim area = Table(Of RegionalArea).Find(g.Key)
                       Return New RegionalAreaTransport With {.ID = g.Key, .Name = If(area Is Nothing, Nothing, area.DisplayName), .DisplayName = If(area Is Nothing, Nothing, area.DisplayName),
                                                             .ClinicIDs = g.Select(Function(a) a.ClinicID).Distinct().ToList()}
                   End Function).ToList()
    End Function

    Public Function GetCommunicationResultByID(CommunicationQueueID As Integer) As CommunicationResults Implements ICommonDataService.GetCommunicationResultByID
        Dim queue = Table(Of CommunicationQueue).Find(CommunicationQueueID)
        If queue Is Nothing Then Return Nothing
        Dim document As String = Nothing
        SentCommunicationDocuments.TryGetValue(queue.ID, document)
        Dim ways As New List(Of String)
        If queue.CommunicationSentEmail Then ways.Add("Email")
        If queue.CommunicationSentMail Then ways.Add("Mail")
        If queue.CommunicationSentPhone Then ways.Add("Phone")
        Return New CommunicationResults With {.CommunicationSentDate = queue.CommunicationSentDate, .AutoDialerResponse = queue.AutoDialerCallOutcome,
                                              .CommunicationResult = If(queue.CommunicationSent, "Sent", "Not Sent"), .SentTo = String.Join(", ", ways), .Content = document}
    End Function

    Public Function GetIssuedReasons() As List(Of Tormevo.ProxyService.IssuedReason) Implements ICommonDataService.GetIssuedReasons
        Return Table(Of Tormevo.ProxyService.IssuedReason).All()
    End Function

    Public Function SaveClinicMonitoring(Monitoring As ClinicMonitoring) As Integer Implements ICommonDataService.SaveClinicMonitoring
        Return Table(Of ClinicMonitoring).Save(Monitoring)
    End Function

End Class
