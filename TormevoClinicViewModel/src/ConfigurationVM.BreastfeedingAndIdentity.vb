' Exposes configuration lookup tables for breastfeeding, language, identity, employment, housing
' and proxy data as shared lists of wrapper objects. Each getter takes the current records of the
' shared m_Configuration, wraps each one in a new lookup instance, stores that list in a matching
' shared field and returns it. Every read therefore rebuilds the list and replaces the cached
' field. The three identity-document subsets do not read m_Configuration directly. They filter the
' result of IdentityDocuments by type ID, which also rebuilds m_IdentityDocuments as a side
' effect.
Imports Tormevo.Clinic.ViewModel.Lookup

Partial Public Class ConfigurationVM
    Inherits ViewModelBase

#Region " Lookup Data "

    ''' <summary>
    ''' Every read creates new InventorySurveyAssessment wrappers, so a caller holding a list from
    ''' an earlier read keeps its old objects; compare items by their wrapped data rather than by
    ''' reference.
    ''' </summary>
    Public Shared ReadOnly Property InventorySurveyAssessments() As IList(Of InventorySurveyAssessment)
        Get
            m_InventorySurveyAssessments = (From _WCM In m_Configuration.InventorySurveyAssessments Select New InventorySurveyAssessment(_WCM)).ToList()
            Return m_InventorySurveyAssessments
        End Get
    End Property

    Public Shared ReadOnly Property BreastfeedingTopics() As IList(Of BreastfeedingTopic)
        Get
            m_BreastfeedingTopics = (From _WCM In m_Configuration.BreastfeedingTopics Select New BreastfeedingTopic(_WCM)).ToList()
            Return m_BreastfeedingTopics
        End Get
    End Property

    Public Shared ReadOnly Property MaterialGivens() As IList(Of MaterialGiven)
        Get
            m_MaterialGivens = (From _WCM In m_Configuration.MaterialGivens Select New MaterialGiven(_WCM)).ToList()
            Return m_MaterialGivens
        End Get
    End Property

    ''' <summary>
    ''' The property name drops the BreastFeeding prefix used by both the configuration collection
    ''' and the wrapper type.
    ''' </summary>
    Public Shared ReadOnly Property PeerCounselingContactLocations() As IList(Of BreastFeedingPeerCounselingContactLocation)
        Get
            m_PeerCounselingContactLocations = (From _WCM In m_Configuration.BreastFeedingPeerCounselingContactLocations Select New BreastFeedingPeerCounselingContactLocation(_WCM)).ToList()
            Return m_PeerCounselingContactLocations
        End Get
    End Property

    Public Shared ReadOnly Property PeerCounselingContactTypes() As IList(Of BreastFeedingPeerCounselingContactType)
        Get
            m_PeerCounselingContactTypes = (From _WCM In m_Configuration.BreastFeedingPeerCounselingContactTypes Select New BreastFeedingPeerCounselingContactType(_WCM)).ToList()
            Return m_PeerCounselingContactTypes
        End Get
    End Property

    Public Shared ReadOnly Property BreastPumpIssuanceReasons() As IList(Of BreastPumpIssuanceReason)
        Get
            m_BreastPumpIssuanceReasons = (From _WCM In m_Configuration.BreastPumpIssuanceReasons Select New BreastPumpIssuanceReason(_WCM)).ToList()
            Return m_BreastPumpIssuanceReasons
        End Get
    End Property

    Public Shared ReadOnly Property NutritionalEducationRefusedReasons() As IList(Of NutritionalEducationRefusedReason)
        Get
            m_NutritionalEducationRefusedReasons = (From _WCM In m_Configuration.NutritionalEducationRefusedReasons Select New NutritionalEducationRefusedReason(_WCM)).ToList()
            Return m_NutritionalEducationRefusedReasons
        End Get
    End Property

    ''' <summary>
    ''' Languages read and languages spoken come from separate configuration collections and wrapper
    ''' types, so each list can be changed independently.
    ''' </summary>
    Public Shared ReadOnly Property LanguagesRead() As IList(Of LanguageRead)
        Get
            m_LanguagesRead = (From _WCM In m_Configuration.LanguagesRead Select New LanguageRead(_WCM)).ToList()
            Return m_LanguagesRead
        End Get
    End Property

    Public Shared ReadOnly Property LanguagesSpoken() As IList(Of LanguageSpoken)
        Get
            m_LanguagesSpoken = (From _WCM In m_Configuration.LanguagesSpoken Select New LanguageSpoken(_WCM)).ToList()
            Return m_LanguagesSpoken
        End Get
    End Property

    Public Shared ReadOnly Property AdjunctProofs() As IList(Of AdjunctProof)
        Get
            m_AdjunctProofs = (From _WCM In m_Configuration.AdjunctProofs Select New AdjunctProof(_WCM)).ToList()
            Return m_AdjunctProofs
        End Get
    End Property

    ''' <summary>
    ''' Wraps each configured physical presence exception in its own ExceptionReasons instance,
    ''' keeping the order in which the configuration yields them.
    ''' </summary>
    Public Shared ReadOnly Property PhysicalPresenceExceptions() As IList(Of ExceptionReasons)
        Get
            m_PhysicalPresenceExceptions = (From _WCM In m_Configuration.PhysicalPresenceExceptions Select New ExceptionReasons(_WCM)).ToList()
            Return m_PhysicalPresenceExceptions
        End Get
    End Property

    Public Shared ReadOnly Property SpecialNeeds() As IList(Of Lookup.SpecialNeed)
        Get
            m_SpecialNeeds = (From _WCM In m_Configuration.SpecialNeeds Select New Lookup.SpecialNeed(_WCM)).ToList()
            Return m_SpecialNeeds
        End Get
    End Property

    Public Shared ReadOnly Property IdentityDocuments() As IList(Of IdentityDocument)
        Get
            m_IdentityDocuments = (From _WCM In m_Configuration.IdentityDocuments Select New IdentityDocument(_WCM)).ToList()
            Return m_IdentityDocuments
        End Get
    End Property

    ''' <summary>
    ''' Keeps only documents whose type ID is 1, 2 or 6, reading IdentityDocuments again so the
    ''' filter runs on freshly built wrappers; for example, a type-2 document appears here but in
    ''' neither the child nor the infant list.
    ''' </summary>
    Public Shared ReadOnly Property AdultIdentityDocuments() As IList(Of IdentityDocument)
        Get
            m_AdultIdentityDocuments = (From _ID In IdentityDocuments Where _ID.IdentityDocumentModel.IdentityDocumentTypeID = 1 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 2 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 6 Select _ID).ToList()
            Return m_AdultIdentityDocuments
        End Get
    End Property

    ''' <summary>
    ''' Keeps type IDs 1, 3, 5 and 6; the sets overlap, so a type-6 document is in both this list
    ''' and the adult list, and a type-5 one is in both this list and the infant list.
    ''' </summary>
    Public Shared ReadOnly Property ChildIdentityDocuments() As IList(Of IdentityDocument)
        Get
            m_ChildIdentityDocuments = (From _ID In IdentityDocuments Where _ID.IdentityDocumentModel.IdentityDocumentTypeID = 1 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 3 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 5 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 6 Select _ID).ToList()
            Return m_ChildIdentityDocuments
        End Get
    End Property

    ''' <summary>
    ''' Keeps type IDs 1, 4 and 5; type 1 is the only ID present in all three subsets, and type 4
    ''' appears only here.
    ''' </summary>
    Public Shared ReadOnly Property InfantIdentityDocuments() As IList(Of IdentityDocument)
        Get
            m_InfantIdentityDocuments = (From _ID In IdentityDocuments Where _ID.IdentityDocumentModel.IdentityDocumentTypeID = 1 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 4 Or _ID.IdentityDocumentModel.IdentityDocumentTypeID = 5 Select _ID).ToList()
            Return m_InfantIdentityDocuments
        End Get
    End Property

    ''' <summary>
    ''' The employment, homeless and proxy-inactivation lookups follow the same pattern: one new
    ''' wrapper per configured record, in configuration order, with the shared field overwritten on
    ''' each read.
    ''' </summary>
    Public Shared ReadOnly Property EmploymentStatuses() As IList(Of EmploymentStatus)
        Get
            m_EmploymentStatuses = (From _WCM In m_Configuration.EmploymentStatuses Select New EmploymentStatus(_WCM)).ToList()
            Return m_EmploymentStatuses
        End Get
    End Property

    Public Shared ReadOnly Property HomelessStatuses() As IList(Of HomelessStatus)
        Get
            m_HomelessStatuses = (From _WCM In m_Configuration.HomelessStatuses Select New HomelessStatus(_WCM)).ToList()
            Return m_HomelessStatuses
        End Get
    End Property

    ''' <summary>
    ''' Wraps the configured proxy inactivation reasons as ReasonInactivated items; like the others,
    ''' the list is rebuilt on each access.
    ''' </summary>
    Public Shared ReadOnly Property ProxyReasonsInactivated() As IList(Of ReasonInactivated)
        Get
            m_ProxyReasonsInactivated = (From _WCM In m_Configuration.ProxyReasonsInactivated Select New ReasonInactivated(_WCM)).ToList()
            Return m_ProxyReasonsInactivated
        End Get
    End Property

#End Region

End Class
