''' <summary>
''' Stand-in for the state database behind the data services: what the services save is kept here,
''' in memory, for the life of the process, and what they are asked is answered from it.
''' </summary>
Friend Module Store

    ''' <summary>Successful sign-ins: user ID, user name and when.</summary>
    Friend ReadOnly Logins As New ConcurrentQueue(Of Tuple(Of Integer, String, Date))

    ''' <summary>The PC study data files made, and whether each was sent.</summary>
    Friend ReadOnly StudyFiles As New ConcurrentDictionary(Of Date, Boolean)

    ''' <summary>Users' calendar criteria by (AppUserID, ClinicID).</summary>
    Friend ReadOnly CalendarCriteria As New ConcurrentDictionary(Of Tuple(Of Integer, Integer), AppUserCalendarCriteria)

    ''' <summary>Caseload trial allocation names by (StateAgencyID, IsStateAgency, AgencyID).</summary>
    Friend ReadOnly CaseloadTrialAllocationNames As New ConcurrentDictionary(Of Tuple(Of Integer, Boolean, Integer), List(Of String))

    ''' <summary>FNS-798 report files by (ParticipationMonthID, FileName).</summary>
    Friend ReadOnly Fns798Reports As New ConcurrentDictionary(Of Tuple(Of Integer, String), Byte())

    ''' <summary>SF-425 report files by (report ID, whether it is the SF-425A attachment).</summary>
    Friend ReadOnly SF425Reports As New ConcurrentDictionary(Of Tuple(Of Integer, Boolean), Byte())

    ''' <summary>Individual IDs by participant ID.</summary>
    Friend ReadOnly IndividualIDs As New ConcurrentDictionary(Of String, Integer)

    ''' <summary>Inventory audit report files by report ID.</summary>
    Friend ReadOnly InventoryAuditReports As New ConcurrentDictionary(Of Integer, Byte())

    ''' <summary>Word templates by file name.</summary>
    Friend ReadOnly WordTemplates As New ConcurrentDictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Physical addresses of outreach organization sites by site ID.</summary>
    Friend ReadOnly SitePhysicalAddresses As New ConcurrentDictionary(Of Integer, Address)

    ''' <summary>EBT accounts (EBAs) by family identifier.</summary>
    Friend ReadOnly EBTAccounts As New ConcurrentDictionary(Of String, EBTUpdateEBARequest)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>When the current EBT card of each account was issued, by family identifier.</summary>
    Friend ReadOnly EBTCards As New ConcurrentDictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The vendors created or updated in the EBT system, and when.</summary>
    Friend ReadOnly EBTVendors As New ConcurrentDictionary(Of Integer, Date)

    ''' <summary>Each family's current formula benefits, by family ID.</summary>
    Friend ReadOnly FormulaBenefits As New ConcurrentDictionary(Of Integer, List(Of FoodIssuanceAggregation))

    ''' <summary>The stored user of that user name (in any case); Nothing when there is none.</summary>
    Friend Function UserNamed(UserName As String) As AppUser
        Return Table(Of AppUser).Where(Function(u) String.Equals(u.UserName, UserName, StringComparison.OrdinalIgnoreCase)).FirstOrDefault()
    End Function

    ''' <summary>The mail the services were asked to send, in order.</summary>
    Friend ReadOnly Outbox As New ConcurrentQueue(Of Tormevo.Framework.Network.SerializeableMailMessage)

    ''' <summary>Families queued for the automated dialer: (StateAgencyID, FamilyID).</summary>
    Friend ReadOnly DialQueue As New ConcurrentQueue(Of Tuple(Of Integer, Integer))

    ''' <summary>The PC study worksheet answers by question ID.</summary>
    Friend ReadOnly StudyAnswers As New ConcurrentDictionary(Of Integer, AssessmentAnswer)

    ''' <summary>Batch groups (names, restart visibility) by ID.</summary>
    Friend ReadOnly BatchGroupRecords As New ConcurrentDictionary(Of Integer, Lookup.BatchGroup)

    ''' <summary>The clinic, local agency and state holidays.</summary>
    Friend ReadOnly Holidays As New ConcurrentBag(Of Holiday)

    ''' <summary>The reference tables' records, by table name.</summary>
    Friend ReadOnly ReferenceTables As New ConcurrentDictionary(Of String, System.Data.DataTable)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The reference table settings: foreign table mappings, locked records, display columns of foreign tables, hidden columns.</summary>
    Friend ReadOnly ReferenceTableSettings As New XElement("ReferenceTableSettings",
        New XElement("ForeignTableMappings"), New XElement("LockedRecords"), New XElement("ForeignKeyToColumnMappings"), New XElement("HideColumnsPerTable"))

    ''' <summary>The health information system's records, by individual ID.</summary>
    Friend ReadOnly HisRecords As New ConcurrentDictionary(Of Integer, His.outResults)

End Module

''' <summary>
''' The saved records of one entity type, by ID, for the life of the process.
''' </summary>
Friend NotInheritable Class Table(Of T As ModelBase)

    Private Shared ReadOnly s_Rows As New ConcurrentDictionary(Of Integer, T)
    Private Shared s_LastID As Integer

    ''' <summary>Keeps the record under its ID, giving a new one (ID 0) the next free ID; returns the ID.</summary>
    Friend Shared Function Save(Row As T) As Integer
        SyncLock s_Rows
            If Row.ID = 0 Then Row.ID = s_LastID + 1
            s_LastID = Math.Max(s_LastID, Row.ID)
            s_Rows(Row.ID) = Row
        End SyncLock
        Return Row.ID
    End Function

    ''' <summary>The record of that ID; Nothing when there is none.</summary>
    Friend Shared Function Find(ID As Integer) As T
        Dim row As T = Nothing
        s_Rows.TryGetValue(ID, row)
        Return row
    End Function

    ''' <summary>The records that match, in ID order.</summary>
    Friend Shared Function Where(Predicate As Func(Of T, Boolean)) As List(Of T)
        Return s_Rows.Values.Where(Predicate).OrderBy(Function(r) r.ID).ToList()
    End Function

    Friend Shared Function All() As List(Of T)
        Return Where(Function(r) True)
    End Function

    Friend Shared Function Remove(ID As Integer) As Boolean
        Return s_Rows.TryRemove(ID, Nothing)
    End Function

End Class

''' <summary>
''' The rows of one code table (lookup), by ID, for the life of the process.
''' </summary>
Friend NotInheritable Class LookupTable(Of T As Lookup.LookupBase)

    Private Shared ReadOnly s_Rows As New ConcurrentDictionary(Of Integer, T)

    ''' <summary>Keeps the row under its ID, giving a new one (ID 0) the next free ID; returns the ID.</summary>
    Friend Shared Function Save(Row As T) As Integer
        SyncLock s_Rows
            If Row.ID = 0 Then Row.ID = If(s_Rows.IsEmpty, 0, s_Rows.Keys.Max()) + 1
            s_Rows(Row.ID) = Row
        End SyncLock
        Return Row.ID
    End Function

    ''' <summary>Keeps a seeded row under the ID it has, ID 0 too.</summary>
    Friend Shared Sub Keep(Row As T)
        s_Rows(Row.ID) = Row
    End Sub

    ''' <summary>The row of that ID; Nothing when there is none.</summary>
    Friend Shared Function Find(ID As Integer) As T
        Dim row As T = Nothing
        s_Rows.TryGetValue(ID, row)
        Return row
    End Function

    ''' <summary>The rows, in display order then ID order.</summary>
    Friend Shared Function All() As List(Of T)
        Return s_Rows.Values.OrderBy(Function(r) r.DisplayOrder).ThenBy(Function(r) r.ID).ToList()
    End Function

End Class
