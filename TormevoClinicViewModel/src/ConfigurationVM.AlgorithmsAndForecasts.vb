Imports Tormevo.Core.Logging
Imports Tormevo.Clinic.Domain.Interfaces
Imports Tormevo.Model
Imports System.IO.Ports
Imports Tormevo.ProxyService.Health_O_Meter_Service
Imports Tormevo.Framework.Extensions
Imports Tormevo.ViewModel

Partial Public Class ConfigurationVM

    ''' <summary>
    ''' Every list here is built on its first read and stored in a shared field. Later reads return
    ''' that same list instance to every screen, so the build runs once per field. m_Configuration
    ''' must already be set before any first read, or the build throws.
    ''' </summary>
    Public Shared ReadOnly Property ViolationReviewPeriodDefinitions As IList(Of Lookup.ViolationReviewPeriodDefinition)
        Get
            If m_ViolationReviewPeriodDefinitions Is Nothing Then
                ' ToList copies the wrapped items at this point, so the cache holds a fixed
                ' snapshot in the same order as the configuration source. An empty source gives an
                ' empty list, which is not Nothing, so it still counts as built and is not
                ' rebuilt. A source collection that is Nothing makes Select throw instead.
                m_ViolationReviewPeriodDefinitions = m_Configuration.ViolationReviewPeriodDefinitions.Select(Function(_ViolationReviewPeriodDefinition) New Lookup.ViolationReviewPeriodDefinition(_ViolationReviewPeriodDefinition)).ToList
            End If
            ' Callers receive the shared list itself rather than a copy. Adding, removing or
            ' reordering items through one caller changes what every other caller sees.
            Return m_ViolationReviewPeriodDefinitions
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other lists in this class, this one is filled by the void reason model's own call
    ''' rather than from m_Configuration.
    ''' </summary>
    Public Shared ReadOnly Property ForcePayVoidReasons As IList(Of Model.Lookup.FIVoidReason)
        Get
            If m_ForcePayVoidReasons Is Nothing Then
                ' If this call returns Nothing, the field stays Nothing and the next read calls it
                ' again. Any other result, even an empty list, is kept and reused from then on.
                m_ForcePayVoidReasons = Model.Lookup.FIVoidReason.GetActiveFIVoidReasons
            End If
            ' When GetActiveFIVoidReasons returned Nothing, this read hands Nothing to the caller,
            ' so any code that binds to or loops over this property must handle that case itself.
            Return m_ForcePayVoidReasons
        End Get
    End Property

    ''' <summary>
    ''' Each configured implementation is wrapped one for one. A source of three entries gives a
    ''' list of three wrappers in the same order, and the second read returns that list without
    ''' touching m_Configuration again.
    ''' </summary>
    Public Shared ReadOnly Property MultipleDisqualificationsImplementations As IList(Of Lookup.MultipleDisqualificationsImplementation)
        Get
            If m_MultipleDisqualificationsImplementations Is Nothing Then
                ' Select alone is lazy, but ToList runs it here, so every wrapper constructor runs
                ' during this first read. If any constructor throws, the assignment never happens,
                ' the field stays Nothing and the next read retries the whole build.
                m_MultipleDisqualificationsImplementations = m_Configuration.MultipleDisqualificationsImplementations.Select(Function(_MultipleDisqualificationsImplementation) New Lookup.MultipleDisqualificationsImplementation(_MultipleDisqualificationsImplementation)).ToList
            End If
            Return m_MultipleDisqualificationsImplementations
        End Get
    End Property

    Public Shared ReadOnly Property InvestigationAssessments As IList(Of Lookup.InvestigationAssessment)
        Get
            If m_InvestigationAssessments Is Nothing Then
                ' This getter is the only place in this file that assigns
                ' m_InvestigationAssessments, so after the first successful read its content
                ' changes only through callers editing the returned list.
                m_InvestigationAssessments = m_Configuration.InvestigationAssessments.Select(Function(_InvestigationAssessment) New Lookup.InvestigationAssessment(_InvestigationAssessment)).ToList
            End If
            Return m_InvestigationAssessments
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this file clears m_ExpenseRevenueCategories, so categories added to
    ''' m_Configuration after the first read do not appear here.
    ''' </summary>
    Public Shared ReadOnly Property ExpenseRevenueCategories As IList(Of Lookup.ExpenseRevenueCategory)
        Get
            If m_ExpenseRevenueCategories Is Nothing Then
                m_ExpenseRevenueCategories = m_Configuration.ExpenseRevenueCategories.Select(Function(_ExpenseRevenueCategory) New Lookup.ExpenseRevenueCategory(_ExpenseRevenueCategory)).ToList
            End If
            Return m_ExpenseRevenueCategories
        End Get
    End Property

    Public Shared ReadOnly Property NavModules As IList(Of Lookup.NavModule)
        Get
            If m_NavModules Is Nothing Then
                ' The lambda parameter name has no effect. Each NavModule wrapper is built from
                ' one configuration entry, and the source order is kept.
                m_NavModules = m_Configuration.NavModules.Select(Function(_m_NavModule) New Lookup.NavModule(_m_NavModule)).ToList
            End If
            Return m_NavModules
        End Get
    End Property
   
    Public Shared ReadOnly Property AlgorithmDomains As IList(Of Lookup.AlgorithmDomain)
        Get
            If m_AlgorithmDomains Is Nothing Then
                ' Domains, functions, operators and placeholders each have their own field and are
                ' built separately. Reading one of these lists does not load the others.
                m_AlgorithmDomains = m_Configuration.AlgorithmDomains.Select(Function(_AlgorithmDomains) New Lookup.AlgorithmDomain(_AlgorithmDomains)).ToList
            End If
            Return m_AlgorithmDomains
        End Get
    End Property
   
    Public Shared ReadOnly Property AlgorithmFunctions As IList(Of Lookup.AlgorithmFunction)
        Get
            If m_AlgorithmFunctions Is Nothing Then
                ' Functions are wrapped in the order the configuration supplies them. Nothing here
                ' sorts, filters or removes duplicates, so two identical source entries give two
                ' separate wrappers.
                m_AlgorithmFunctions = m_Configuration.AlgorithmFunctions.Select(Function(_AlgorithmFunctions) New Lookup.AlgorithmFunction(_AlgorithmFunctions)).ToList
            End If
            Return m_AlgorithmFunctions
        End Get
    End Property
    Public Shared ReadOnly Property AlgorithmOperators As IList(Of Lookup.AlgorithmOperator)
        Get
            If m_AlgorithmOperators Is Nothing Then
                ' ToList produces a List(Of AlgorithmOperator), so the returned IList is writable,
                ' not read-only.
                m_AlgorithmOperators = m_Configuration.AlgorithmOperators.Select(Function(_AlgorithmOperators) New Lookup.AlgorithmOperator(_AlgorithmOperators)).ToList
            End If
            Return m_AlgorithmOperators
        End Get
    End Property
    Public Shared ReadOnly Property AlgorithmPlaceholders As IList(Of Lookup.AlgorithmPlaceholder)
        Get
            If m_AlgorithmPlaceholders Is Nothing Then
                ' The cache check is a plain Nothing test. The first read pays for wrapping every
                ' placeholder, and later reads cost only that test.
                m_AlgorithmPlaceholders = m_Configuration.AlgorithmPlaceholders.Select(Function(_AlgorithmPlaceholders) New Lookup.AlgorithmPlaceholder(_AlgorithmPlaceholders)).ToList
            End If
            Return m_AlgorithmPlaceholders
        End Get
    End Property
    Public Shared ReadOnly Property CommunicationTemplateTypes As IList(Of Lookup.CommunicationTemplateType)
        Get
            If m_CommunicationTemplateTypes Is Nothing Then
                ' If m_Configuration is Nothing here, reading CommunicationTemplateTypes from it
                ' throws a NullReferenceException and the field stays Nothing, so a later read
                ' after m_Configuration is set can still succeed.
                m_CommunicationTemplateTypes = m_Configuration.CommunicationTemplateTypes.Select(Function(_CommunicationTemplateType) New Lookup.CommunicationTemplateType(_CommunicationTemplateType)).ToList
            End If
            Return m_CommunicationTemplateTypes
        End Get
    End Property

    Public Shared ReadOnly Property PreferredMethodsOfContact As IList(Of Lookup.PreferredMethodOfContact)
        Get
            If m_PreferredMethodsOfContact Is Nothing Then
                ' Because every read returns the same instance, an item a screen holds as its
                ' selection stays the same object across reads, so reference comparisons against
                ' this list keep matching.
                m_PreferredMethodsOfContact = m_Configuration.PreferredMethodsOfContact.Select(Function(_Contact) New Lookup.PreferredMethodOfContact(_Contact)).ToList
            End If
            Return m_PreferredMethodsOfContact
        End Get
    End Property

   
    Public Shared ReadOnly Property ExternalFactorComparisonMetrics As IList(Of Lookup.ExternalFactorComparisonMetric)
        Get
            If m_ExternalFactorComparisonMetrics Is Nothing Then
                ' Comparison metrics and forecast component types are cached in separate fields,
                ' so either list can be read without the other being built.
                m_ExternalFactorComparisonMetrics = m_Configuration.ExternalFactorComparisonMetrics.Select(Function(_EFCM) New Lookup.ExternalFactorComparisonMetric(_EFCM)).ToList
            End If
            Return m_ExternalFactorComparisonMetrics
        End Get
    End Property

    Public Shared ReadOnly Property ForecastComponentTypes As IList(Of Lookup.ForecastComponentType)
        Get
            If m_ForecastComponentTypes Is Nothing Then
                m_ForecastComponentTypes = m_Configuration.ForecastComponentTypes.Select(Function(_FCT) New Lookup.ForecastComponentType(_FCT)).ToList
            End If
            Return m_ForecastComponentTypes
        End Get
    End Property

    ''' <summary>
    ''' AppointmentStatus, AppointmentMadeType and PendingListStatus are written without the Lookup
    ''' qualifier, so these names are resolved through the file's imports and enclosing namespace.
    ''' The caching follows the same once-per-field pattern as the other lists.
    ''' </summary>
    Public Shared ReadOnly Property AppointmentStatuses As IList(Of AppointmentStatus)
        Get
            If m_AppointmentStatuses Is Nothing Then
                m_AppointmentStatuses = m_Configuration.AppointmentStatuses.Select(Function(_AppointmentStatus) New AppointmentStatus(_AppointmentStatus)).ToList
            End If
            Return m_AppointmentStatuses
        End Get
    End Property

    Public Shared ReadOnly Property AppointmentMadeTypes As IList(Of AppointmentMadeType)
        Get
            If m_AppointmentMadeTypes Is Nothing Then
                m_AppointmentMadeTypes = m_Configuration.AppointmentMadeTypes.Select(Function(_AppointmentMadeType) New AppointmentMadeType(_AppointmentMadeType)).ToList
            End If
            Return m_AppointmentMadeTypes
        End Get
    End Property

    Public Shared ReadOnly Property AlternateFundingSources As IList(Of Lookup.AlternateFundingSource)
        Get
            If m_AlternateFundingSources Is Nothing Then
                ' Replacing m_Configuration after this list is built does not rebuild it, because
                ' the getter builds only while the field is Nothing.
                m_AlternateFundingSources = m_Configuration.AlternateFundingSources.Select(Function(_AlternateFundingSource) New Lookup.AlternateFundingSource(_AlternateFundingSource)).ToList
            End If
            Return m_AlternateFundingSources
        End Get
    End Property

    Public Shared ReadOnly Property PendingListStatuses As IList(Of PendingListStatus)
        Get
            If m_PendingListStatuses Is Nothing Then
                m_PendingListStatuses = m_Configuration.PendingListStatuses.Select(Function(_PendingListStatus) New PendingListStatus(_PendingListStatus)).ToList
            End If
            Return m_PendingListStatuses
        End Get
    End Property

    Public Shared ReadOnly Property EventTypes As IList(Of Lookup.EventType)
        Get
            If m_EventTypes Is Nothing Then
                ' EventTypes and TrainingEventTypes come from two separate configuration
                ' collections and two separate fields, so an entry in one never appears in the
                ' other.
                m_EventTypes = m_Configuration.EventTypes.Select(Function(_EventType) New Lookup.EventType(_EventType)).ToList
            End If
            Return m_EventTypes
        End Get
    End Property

    Public Shared ReadOnly Property TrainingEventTypes As IList(Of Lookup.TrainingEventType)
        Get
            If m_TrainingEventTypes Is Nothing Then
                m_TrainingEventTypes = m_Configuration.TrainingEventTypes.Select(Function(_TrainingEventType) New Lookup.TrainingEventType(_TrainingEventType)).ToList
            End If
            Return m_TrainingEventTypes
        End Get
    End Property

    Public Shared ReadOnly Property StaffRoleCodes As IList(Of Lookup.StaffRoleCode)
        Get
            If m_StaffRoleCodes Is Nothing Then
                ' The only guard is the Nothing test. A caller that clears the returned list
                ' leaves an empty but non-Nothing cache, and this getter never refills it.
                m_StaffRoleCodes = m_Configuration.StaffRoleCodes.Select(Function(_StaffRoleCode) New Lookup.StaffRoleCode(_StaffRoleCode)).ToList
            End If
            Return m_StaffRoleCodes
        End Get
    End Property

    Public Shared ReadOnly Property VendorRepresentativeTypes As IList(Of Lookup.VendorRepresentativeType)
        Get
            If m_VendorRepresentativeTypes Is Nothing Then
                m_VendorRepresentativeTypes = m_Configuration.VendorRepresentativeTypes.Select(Function(_VendorRepresentativeType) New Lookup.VendorRepresentativeType(_VendorRepresentativeType)).ToList
            End If
            ' Every read after the first returns this same instance, so code that needs its own
            ' editable copy must copy the list itself.
            Return m_VendorRepresentativeTypes
        End Get
    End Property

End Class
