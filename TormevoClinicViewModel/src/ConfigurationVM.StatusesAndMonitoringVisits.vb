' Exposes the clinic's configuration lookup lists as shared, read-only properties, each built on
' first read from the matching collection on the shared m_Configuration object. Every getter
' follows one pattern: if its shared cache field is Nothing, it wraps each configuration item in a
' lookup or view-model object with LINQ Select, materializes the result with ToList and stores it;
' later reads return that stored list. Because the caches are shared, one list per property serves
' every ConfigurationVM instance. m_Configuration must be populated before any of these properties
' is first read.
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Lookup

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region " Properties"
#Region "PublicProperties"

    ''' <summary>
    ''' Gets the unit of measure options.
    ''' </summary>
    Public Shared ReadOnly Property UnitOfMeasure As IList(Of UnitOfMeasure)
        Get
            ' Nothing is the only marker for a list that has not been built yet. An empty
            ' configuration collection still yields a non-Nothing empty list, which is cached and
            ' not read again.
            If m_UnitOfMeasure Is Nothing Then
                ' ToList takes a snapshot, so units added to m_Configuration.UnitOfMeasures after
                ' this first read never appear here. If m_Configuration is Nothing the member
                ' access throws NullReferenceException; if the collection itself is Nothing,
                ' Select throws ArgumentNullException.
                m_UnitOfMeasure = m_Configuration.UnitOfMeasures.Select(Function(p) New UnitOfMeasure(p)).ToList()
            End If
            ' Every caller receives this same list object, so an item added or removed through the
            ' returned IList is seen by all later readers of UnitOfMeasure.
            Return m_UnitOfMeasure
        End Get
    End Property

    ''' <summary>
    ''' Gets the issuance frequency options.
    ''' </summary>
    Public Shared ReadOnly Property IssuanceFrequency As IList(Of IssuanceFrequency)
        Get
            If m_IssuanceFrequency Is Nothing Then
                ' Each wrapper is constructed once per configuration item. For a collection of 4
                ' frequencies, the first read creates 4 IssuanceFrequency objects and later reads
                ' create none.
                m_IssuanceFrequency = m_Configuration.IssuanceFrequency.Select(Function(p) New IssuanceFrequency(p)).ToList()
            End If
            Return m_IssuanceFrequency
        End Get
    End Property

    ''' <summary>
    ''' Gets the Journal activity options.
    ''' </summary>
    Public Shared ReadOnly Property JournalActivity As IList(Of JournalActivity)
        Get
            If m_JournalActivity Is Nothing Then
                ' Select and ToList keep source order, so the options appear in the order that
                ' m_Configuration.JournalActivity enumerates them.
                m_JournalActivity = m_Configuration.JournalActivity.Select(Function(p) New JournalActivity(p)).ToList()
            End If
            Return m_JournalActivity
        End Get
    End Property

    ''' <summary>
    ''' Gets the Vendor store types
    ''' </summary>
    Public Shared ReadOnly Property VendorStoreTypes As IList(Of VendorStoreType)
        Get
            If m_VendorStoreTypes Is Nothing Then
                ' The cache field is assigned only after ToList finishes. If a constructor throws
                ' part way through, the field stays Nothing and the next read tries the whole
                ' build again.
                m_VendorStoreTypes = m_Configuration.VendorStoreTypes.Select(Function(p) New VendorStoreType(p)).ToList()
            End If
            Return m_VendorStoreTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the Customer service issue statuses.
    ''' </summary>
    Public Shared ReadOnly Property CustomerServiceIssueStatuses As IList(Of CustomerServiceIssueStatus)
        Get
            If m_CustomerServiceIssueStatuses Is Nothing Then
                ' These are wrapper objects, not the configuration items themselves, so code
                ' comparing entries must compare through the wrapper's own members.
                m_CustomerServiceIssueStatuses = m_Configuration.CustomerServiceIssueStatuses.Select(Function(p) New CustomerServiceIssueStatus(p)).ToList()
            End If
            Return m_CustomerServiceIssueStatuses
        End Get
    End Property


    ''' <summary>
    ''' Gets the Application statuses.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationStatuses As IList(Of ApplicationStatus)
        Get
            If m_ApplicationStatuses Is Nothing Then
                m_ApplicationStatuses = m_Configuration.ApplicationStatuses.Select(Function(_AppStatus) New ApplicationStatus(_AppStatus)).ToList()
            End If
            Return m_ApplicationStatuses
        End Get
    End Property

	''' <summary>
	''' Gets the Income Frequency options.
	''' </summary>
	Public Shared ReadOnly Property IncomeFrequencies As IList(Of IncomeFrequencyVM)
		Get
			If m_IncomeFrequencies Is Nothing Then
				' Items here are IncomeFrequencyVM objects rather than Lookup wrappers. The
				' caching pattern is otherwise identical, with one wrapper per configuration
				' entry.
				m_IncomeFrequencies = m_Configuration.IncomeFrequencies.Select(Function(_IncomeFrequency) New IncomeFrequencyVM(_IncomeFrequency)).ToList()
			End If
            Return m_IncomeFrequencies
        End Get
    End Property

    ''' <summary>
    ''' Gets the Total Income Frequency options.
    ''' </summary>
    Public Shared ReadOnly Property TotalIncomeFrequencies As IList(Of TotalIncomeFrequencyVM)
        Get
            If m_TotalIncomeFrequencies Is Nothing Then
                ' This list has its own cache field, separate from IncomeFrequencies, so the two
                ' lists are built and held independently even if their sources share items.
                m_TotalIncomeFrequencies = m_Configuration.TotalIncomeFrequencies.Select(Function(_TotalIncomeFrequency) New TotalIncomeFrequencyVM(_TotalIncomeFrequency)).ToList()
            End If
            Return m_TotalIncomeFrequencies
        End Get
    End Property

    ''' <summary>
    ''' Gets the Price Survey Statuses.
    ''' </summary>
    Public Shared ReadOnly Property PriceSurveyStatuses As IList(Of PriceSurveyStatus)
        Get
            If m_PriceSurveyStatuses Is Nothing Then
                m_PriceSurveyStatuses = m_Configuration.PriceSurveyStatuses.Select(Function(_Item) New PriceSurveyStatus(_Item)).ToList()
            End If
            Return m_PriceSurveyStatuses
        End Get
    End Property

    ''' <summary>
    ''' Gets the Inventory Transfer Request Statuses.
    ''' </summary>
    Public Shared ReadOnly Property InventoryTransferRequestStatuses As IList(Of Lookup.InventoryTransferRequestStatus)
        Get
            If m_InventoryTransferRequestStatuses Is Nothing Then
                ' The wrapper type is qualified with Lookup, which fixes it as the class built
                ' here even where another imported namespace has a type of the same name.
                m_InventoryTransferRequestStatuses = m_Configuration.InventoryTransferRequestStatuses.Select(Function(_Item) New Lookup.InventoryTransferRequestStatus(_Item)).ToList()
            End If
            Return m_InventoryTransferRequestStatuses
        End Get
    End Property

    ''' <summary>
    ''' Gets the Inventory Transfer Request Status Types.
    ''' </summary>
    Public Shared ReadOnly Property InventoryTransferRequestSubmitToTypes As IList(Of InventoryTransferRequestSubmitToType)
        Get
            If m_InventoryTransferRequestSubmitToTypes Is Nothing Then
                ' The element type built in Select must match the declared IList element type, or
                ' ToList's result will not convert on assignment.
                m_InventoryTransferRequestSubmitToTypes = m_Configuration.InventoryTransferRequestSubmitToTypes.Select(Function(_Item) New InventoryTransferRequestSubmitToType(_Item)).ToList()
            End If
            Return m_InventoryTransferRequestSubmitToTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the Report Statuses.
    ''' </summary>
    Public Shared ReadOnly Property ReportStatuses As IList(Of ReportStatus)
        Get
            If m_ReportStatuses Is Nothing Then
                m_ReportStatuses = m_Configuration.ReportStatuses.Select(Function(_Item) New ReportStatus(_Item)).ToList()
            End If
            Return m_ReportStatuses
        End Get
    End Property

    ''' <summary>
    ''' Gets the BatchProcess options.
    ''' </summary>
    Public Shared ReadOnly Property BatchProcesses As IList(Of BatchProcess)
        Get
            If m_BatchProcesses Is Nothing Then
                ' The fully qualified constructor produces the same Lookup.BatchProcess type that
                ' the property's IList(Of BatchProcess) declares through the Lookup import.
                m_BatchProcesses = m_Configuration.BatchProcesses.Select(Function(_BatchProcess) New Tormevo.Clinic.ViewModel.Lookup.BatchProcess(_BatchProcess)).ToList()
            End If
            Return m_BatchProcesses
        End Get
    End Property

    ''' <summary>
    ''' Gets the SystemProcess options.
    ''' </summary>
    Public Shared ReadOnly Property SystemProcesses As IList(Of SystemProcess)
        Get
            If m_SystemProcesses Is Nothing Then
                m_SystemProcesses = m_Configuration.SystemProcesses.Select(Function(_SystemProcess) New Tormevo.Clinic.ViewModel.Lookup.SystemProcess(_SystemProcess)).ToList()
            End If
            Return m_SystemProcesses
        End Get
    End Property

    ''' <summary>
    ''' Gets the Monitoring Visit Assessments.
    ''' </summary>
    Public Shared ReadOnly Property MonitoringVisitAssessments As IList(Of MonitoringVisitAssessment)
        Get
            If m_MonitoringVisitAssessments Is Nothing Then
                ' Assessments are read from m_Configuration only once per process run; later
                ' changes to the configuration need a new cached list to become visible.
                m_MonitoringVisitAssessments = m_Configuration.MonitoringVisitAssessments.Select(Function(_MonitoringVisitAssessment) New Tormevo.Clinic.ViewModel.Lookup.MonitoringVisitAssessment(_MonitoringVisitAssessment)).ToList()
            End If
            Return m_MonitoringVisitAssessments
        End Get
    End Property

    ''' <summary>
    ''' Gets the Vendor High Risk Reasons.
    ''' </summary>
    Public Shared ReadOnly Property VendorHighRiskReasons As IList(Of Lookup.VendorHighRiskReason)
        Get
            ' This property caches in m_HighRiskReasons, whose name differs from the property's. A
            ' new lookup property needs its own shared field so that lists never overwrite one
            ' another.
            If m_HighRiskReasons Is Nothing Then
                m_HighRiskReasons = m_Configuration.VendorHighRiskReasons.Select(Function(_HighRiskReason) New Tormevo.Clinic.ViewModel.Lookup.VendorHighRiskReason(_HighRiskReason)).ToList()
            End If
            Return m_HighRiskReasons
        End Get
    End Property

    ''' <summary>
    ''' Gets the Monitoring Visit Statuses
    ''' </summary>
    Public Shared ReadOnly Property MonitoringVisitStatuses As IList(Of MonitoringVisitStatus)
        Get
            If m_MonitoringVisitStatuses Is Nothing Then
                ' Visit statuses, visit types and assessments each keep a separate cache, so
                ' reading one of them does not build the others.
                m_MonitoringVisitStatuses = m_Configuration.MonitoringVisitStatuses.Select(Function(_MonitoringVisitStatus) New Tormevo.Clinic.ViewModel.Lookup.MonitoringVisitStatus(_MonitoringVisitStatus)).ToList()
            End If
            Return m_MonitoringVisitStatuses
        End Get
    End Property

    ''' <summary>
    ''' Gets the Monitoring Visit Types.
    ''' </summary>
    Public Shared ReadOnly Property MonitoringVisitTypes As IList(Of MonitoringVisitType)
        Get
            If m_MonitoringVisitTypes Is Nothing Then
                m_MonitoringVisitTypes = m_Configuration.MonitoringVisitTypes.Select(Function(_MonitoringVisitType) New Tormevo.Clinic.ViewModel.Lookup.MonitoringVisitType(_MonitoringVisitType)).ToList()
            End If
            Return m_MonitoringVisitTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the Violation Types.
    ''' </summary>
    Public Shared ReadOnly Property ViolationTypes As IList(Of ViolationType)
        Get
            If m_ViolationTypes Is Nothing Then
                ' An empty ViolationTypes collection gives callers an empty list, not Nothing, so
                ' binding code need not check for Nothing once m_Configuration is set.
                m_ViolationTypes = m_Configuration.ViolationTypes.Select(Function(_ViolationType) New Tormevo.Clinic.ViewModel.Lookup.ViolationType(_ViolationType)).ToList()
            End If
            Return m_ViolationTypes
        End Get
    End Property

    ''' <summary>
    ''' Gets the New Applicant Price Acceptance Methods.
    ''' </summary>
    Public Shared ReadOnly Property NewApplicantPriceAcceptanceMethods As IList(Of NewApplicantPriceAcceptanceMethod)
        Get
            If m_NewApplicantPriceAcceptanceMethods Is Nothing Then
                ' Each configuration item maps to exactly one NewApplicantPriceAcceptanceMethod
                ' wrapper, so the cached list's count equals the source collection's count at
                ' first read.
                m_NewApplicantPriceAcceptanceMethods = m_Configuration.NewApplicantPriceAcceptanceMethods.Select(Function(_NewApplicantPriceAcceptanceMethod) New Tormevo.Clinic.ViewModel.Lookup.NewApplicantPriceAcceptanceMethod(_NewApplicantPriceAcceptanceMethod)).ToList()
            End If
            ' Returns the list cached on first read, with no further access to m_Configuration.
            Return m_NewApplicantPriceAcceptanceMethods
        End Get
    End Property
#End Region
#End Region

End Class
