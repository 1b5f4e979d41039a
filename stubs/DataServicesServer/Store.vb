''' <summary>
''' Stand-in for the state database behind the data services: what the services save is kept here,
''' in memory, for the life of the process, and what they are asked is answered from it.
''' </summary>
Friend Module Store

    ''' <summary>Checked-out clinics by clinic ID.</summary>
    Friend ReadOnly CheckOuts As New ConcurrentDictionary(Of Integer, Tormevo.Framework.DataSyncCheckOutInfo)

    ''' <summary>Successful sign-ins: user ID, user name and when.</summary>
    Friend ReadOnly Logins As New ConcurrentQueue(Of Tuple(Of Integer, String, Date))

    ''' <summary>The PC study data files made, and whether each was sent.</summary>
    Friend ReadOnly StudyFiles As New ConcurrentDictionary(Of Date, Boolean)

    ''' <summary>Users' calendar criteria by (AppUserID, ClinicID).</summary>
    Friend ReadOnly CalendarCriteria As New ConcurrentDictionary(Of Tuple(Of Integer, Integer), Object)

    ''' <summary>Caseload trial allocation names by (StateAgencyID, IsStateAgency, AgencyID).</summary>
    Friend ReadOnly CaseloadTrialAllocationNames As New ConcurrentDictionary(Of Tuple(Of Integer, Boolean, Integer), List(Of String))

    ''' <summary>FNS-798 report files by (ParticipationMonthID, FileName).</summary>
    Friend ReadOnly Fns798Reports As New ConcurrentDictionary(Of Tuple(Of Integer, String), Byte())

    ''' <summary>Individual IDs by participant ID.</summary>
    Friend ReadOnly IndividualIDs As New ConcurrentDictionary(Of String, Integer)

    ''' <summary>Inventory audit report files by report ID.</summary>
    Friend ReadOnly InventoryAuditReports As New ConcurrentDictionary(Of Integer, Byte())

    ''' <summary>Word templates by file name.</summary>
    Friend ReadOnly WordTemplates As New ConcurrentDictionary(Of String, Byte())(StringComparer.OrdinalIgnoreCase)

End Module
