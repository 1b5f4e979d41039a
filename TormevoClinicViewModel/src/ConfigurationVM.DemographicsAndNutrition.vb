' Supplies shared, read-only lookup lists of demographic, nutrition-education, referral and
' related code-table values. Each property reads a collection from the shared m_Configuration
' object, wraps each item in the matching Lookup class through that class's constructor, and
' builds the list with ToList. The list is stored in a shared backing field on first read, and
' every later read returns that same instance, so all callers share one list per property.
' m_Configuration must be assigned before any of these properties is first read; if it is Nothing,
' the member access on it throws a NullReferenceException.
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Framework.ViewModels

#Region " Class ConfigurationVM "
Partial Public Class ConfigurationVM

#Region " Properties "
    ''' <summary>
    '''     Collectioon of MilitaryStatus Status 
    ''' </summary>
    Public Shared ReadOnly Property MilitaryStatuses() As IList(Of Lookup.MilitaryStatus)
        Get
            ' Nothing is the only sign that the list has not been built. An empty source still
            ' yields an empty list that is not Nothing, so that list stays cached and the
            ' configuration is not read again for this property.
            If (m_MilitaryStatuses Is Nothing) Then
                ' ToList runs the query immediately, so the list is a snapshot of the
                ' configuration's MilitaryStatuses at first access. Items added to that collection
                ' afterwards never appear here.
                m_MilitaryStatuses = (From _WCM In m_Configuration.MilitaryStatuses Select New Lookup.MilitaryStatus(_WCM)).ToList
            End If
            ' Every caller gets the same List instance, so adding or removing items through the
            ' returned IList changes what all other callers see.
            Return m_MilitaryStatuses
        End Get
    End Property

    ''' <summary>
    '''     Collectioon of Education Levels
    ''' </summary>
    Public Shared ReadOnly Property EducationLevels() As IList(Of Lookup.EducationLevel)
        Get
            If (m_EducationLevels Is Nothing) Then
                ' EducationLevels follows the same rule: its wrappers are created once, on the
                ' first read.
                m_EducationLevels = (From _WCM In m_Configuration.EducationLevels Select New Lookup.EducationLevel(_WCM)).ToList
            End If
            Return m_EducationLevels
        End Get
    End Property

    ''' <summary>
    '''     Collectioon of Ethnicities types
    ''' </summary>
    Public Shared ReadOnly Property Ethnicities() As IList(Of Lookup.Ethnicity)
        Get
            If (m_Ethnicities Is Nothing) Then
                m_Ethnicities = (From _WCM In m_Configuration.Ethnicities Select New Lookup.Ethnicity(_WCM)).ToList
            End If
            Return m_Ethnicities
        End Get
    End Property

    ''' <summary>
    '''     Collectioon of races
    ''' </summary>
    Public Shared ReadOnly Property Races() As IList(Of Lookup.Race)
        Get
            If (m_Races Is Nothing) Then
                ' Wrappers are created one per configuration item, in the order of
                ' m_Configuration.Races. No sorting or filtering is applied.
                m_Races = (From _WCM In m_Configuration.Races Select New Lookup.Race(_WCM)).ToList
            End If
            Return m_Races
        End Get
    End Property

    Public Shared ReadOnly Property WICTaskPriorityLevels() As IList(Of Lookup.WicTaskPriorityLevel)
        Get
            If (m_WICTaskPriorityLevels Is Nothing) Then
                ' One WicTaskPriorityLevel wrapper is built per item of the configuration's
                ' WICTaskPriorityLevels collection. The result is cached like the other lists.
                m_WICTaskPriorityLevels = (From _WCM In m_Configuration.WICTaskPriorityLevels Select New Lookup.WicTaskPriorityLevel(_WCM)).ToList
            End If
            Return m_WICTaskPriorityLevels
        End Get
    End Property

#End Region

#Region "Nutrition Education"
    Public Shared ReadOnly Property NutritionEducationClassModes() As IList(Of Lookup.NutritionEducationClassMode)
        Get
            If m_NutritionEducationClassModes Is Nothing Then
                m_NutritionEducationClassModes = (From _WCM In m_Configuration.NutritionEducationClassModes Select New Lookup.NutritionEducationClassMode(_WCM)).ToList

            End If
            Return m_NutritionEducationClassModes
        End Get
    End Property

    ''' <summary>
    ''' Despite the singular name, this returns a list with one OnlineApplicantStatus wrapper per
    ''' configuration item.
    ''' </summary>
    Public Shared ReadOnly Property OnlineApplicantStatus() As IList(Of Lookup.OnlineApplicantStatus)
        Get
            If m_OnlineApplicantStatus Is Nothing Then
                m_OnlineApplicantStatus = (From _WCM In m_Configuration.OnlineApplicantStatus Select New Lookup.OnlineApplicantStatus(_WCM)).ToList
            End If
            Return m_OnlineApplicantStatus
        End Get
    End Property

    Public Shared ReadOnly Property NutritionEducationMethod() As IList(Of Lookup.Method)
        Get
            If m_NutritionEducationMethod Is Nothing Then
                ' The source is the configuration's general Methods collection. No filter narrows
                ' it to nutrition education, so every item of Methods becomes a Lookup.Method
                ' here.
                m_NutritionEducationMethod = (From _WCM In m_Configuration.Methods Select New Lookup.Method(_WCM)).ToList
            End If
            Return m_NutritionEducationMethod
        End Get
    End Property

    Public Shared ReadOnly Property NutritionEducationType() As IList(Of Lookup.NutritionEducationType)
        Get
            If m_NutritionEducationType Is Nothing Then
                ' The backing field and property are named in the singular, but they hold one
                ' NutritionEducationType wrapper for each item in NutritionEducationTypes.
                m_NutritionEducationType = (From _WCM In m_Configuration.NutritionEducationTypes Select New Lookup.NutritionEducationType(_WCM)).ToList
            End If
            Return m_NutritionEducationType
        End Get
    End Property

#End Region

#Region "Formula Given Amount"
    Public Shared ReadOnly Property FormulaGivenAmounts() As IList(Of Lookup.FormulaGivenAmount)
        Get
            If m_FormulaGivenAmounts Is Nothing Then
                ' Unlike the other lists, this one is filtered: items whose ID equals 1 are left
                ' out. For a source with IDs 1, 2 and 3, the cached list holds wrappers for 2 and
                ' 3 only, so a search of this list for ID 1 finds nothing.
                m_FormulaGivenAmounts = (From _FGA In m_Configuration.FormulaGivenAmount Where _FGA.ID <> 1 Select New Lookup.FormulaGivenAmount(_FGA)).ToList
            End If
            Return m_FormulaGivenAmounts
        End Get
    End Property
#End Region

    Public Shared ReadOnly Property TransactionTypes() As IList(Of Lookup.TransactionType)
        Get
            If (m_TransactionTypes Is Nothing) Then
                m_TransactionTypes = (From _WCM In m_Configuration.TransactionTypes Select New Lookup.TransactionType(_WCM)).ToList
            End If
            Return m_TransactionTypes
        End Get
    End Property
    ''' <summary>
    ''' Collection of NutritionEducationStatus Status 
    ''' </summary>
    Public Shared ReadOnly Property NutritionEducationStatuses() As IList(Of Lookup.NutritionEducationStatus)
        Get
            If (m_NutritionEducationStatuses Is Nothing) Then
                ' One NutritionEducationStatus wrapper is created per configuration item. Once the
                ' field is set, this getter never rebuilds it.
                m_NutritionEducationStatuses = (From _WCM In m_Configuration.NutritionEducationStatuses Select New Lookup.NutritionEducationStatus(_WCM)).ToList
            End If
            Return m_NutritionEducationStatuses
        End Get
    End Property

    Public Shared ReadOnly Property AddressStates() As IList(Of Lookup.State)
        Get
            If (m_AddressStates Is Nothing) Then
                ' The configuration's AddressStates items are wrapped in Lookup.State, so
                ' consumers work with State objects rather than the raw configuration items.
                m_AddressStates = (From _WCM In m_Configuration.AddressStates Select New Lookup.State(_WCM)).ToList
            End If
            Return m_AddressStates
        End Get
    End Property

    Public Shared ReadOnly Property ImmunizationStatuses() As IList(Of Lookup.ImmunizationStatus)
        Get
            If m_ImmunizationStatuses Is Nothing Then
                m_ImmunizationStatuses = (From _WCM In m_Configuration.ImmunizationStatuses Select New Lookup.ImmunizationStatus(_WCM)).ToList
            End If
            Return m_ImmunizationStatuses
        End Get
    End Property

    Public Shared ReadOnly Property BreastFeedingStoppedAges() As IList(Of Lookup.BreastFeedingStoppedAge)
        Get
            If m_BreastFeedingStoppedAges Is Nothing Then
                ' The range variable _BFSA holds one item of BreastFeedingStoppedAges, and each
                ' item becomes one wrapper.
                m_BreastFeedingStoppedAges = (From _BFSA In m_Configuration.BreastFeedingStoppedAges Select New Lookup.BreastFeedingStoppedAge(_BFSA)).ToList

            End If
            Return m_BreastFeedingStoppedAges
        End Get
    End Property

    Public Shared ReadOnly Property SupplementGivenAges() As IList(Of Lookup.SupplementGivenAge)
        Get
            If m_SupplementGivenAges Is Nothing Then
                ' The range variable reuses the name _BFSA, but its source here is
                ' SupplementGivenAges. Each item becomes one SupplementGivenAge wrapper.
                m_SupplementGivenAges = (From _BFSA In m_Configuration.SupplementGivenAges Select New Lookup.SupplementGivenAge(_BFSA)).ToList

            End If
            Return m_SupplementGivenAges
        End Get
    End Property

    Public Shared ReadOnly Property GrowthChartTypes() As IList(Of Lookup.GrowthChartType)
        Get
            If m_GrowthChartTypes Is Nothing Then
                m_GrowthChartTypes = (From _WCM In m_Configuration.GrowthChartTypes Select New Lookup.GrowthChartType(_WCM)).ToList
            End If
            Return m_GrowthChartTypes
        End Get
    End Property

    Public Shared ReadOnly Property UnitOfMeasures() As IList(Of Lookup.UnitOfMeasure)
        Get
            If m_UnitOfMeasures Is Nothing Then
                ' UnitOfMeasures is unfiltered, so the list size equals the configuration
                ' collection's size at first read.
                m_UnitOfMeasures = (From _WCM In m_Configuration.UnitOfMeasures Select New Lookup.UnitOfMeasure(_WCM)).ToList
            End If
            Return m_UnitOfMeasures
        End Get
    End Property

    Public Shared ReadOnly Property FICreationStatuses() As IList(Of Lookup.FICreationStatus)
        Get
            If (m_FICreationStatuses Is Nothing) Then
                m_FICreationStatuses = (From _WCM In m_Configuration.FICreationStatuses Select New Lookup.FICreationStatus(_WCM)).ToList
            End If
            Return m_FICreationStatuses
        End Get
    End Property

    ''' <summary> A list of all the referral types. </summary>
    Public Shared ReadOnly Property ReferralType() As IList(Of Lookup.ReferralType)
        Get
            If (m_ReferralType Is Nothing) Then
                ' The summary's "all" holds because m_Configuration.ReferralType is wrapped
                ' without any Where clause.
                m_ReferralType = (From _WCM In m_Configuration.ReferralType Select New Lookup.ReferralType(_WCM)).ToList
            End If
            Return m_ReferralType
        End Get
    End Property

    Public Shared ReadOnly Property ReferralResult() As IList(Of Lookup.ReferralResult)
        Get
            If (m_ReferralResult Is Nothing) Then
                ' Referral results follow the same build-once rule: the first read fixes the
                ' contents for every later caller.
                m_ReferralResult = (From _WCM In m_Configuration.ReferralResult Select New Lookup.ReferralResult(_WCM)).ToList
            End If
            Return m_ReferralResult
        End Get
    End Property

End Class
#End Region
