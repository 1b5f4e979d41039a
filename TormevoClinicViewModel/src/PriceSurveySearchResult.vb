' Wraps a Model.PriceSurveySearchResult as read-only properties for display in price survey search
' lists. Either constructor wraps a search result the model already returned, or builds a new
' model result by copying selected fields from a PriceSurvey. Every property except PriceSurvey
' reads through to the wrapped model result. HasFoodBasketAnalysis is the one value worked out
' here rather than passed through.
Imports Tormevo.Framework
Imports Tormevo.Model

Public Class PriceSurveySearchResult

#Region "Declarations"

    ''' <summary>
    ''' Backs every property except PriceSurvey.
    ''' </summary>
    Private m_SearchResult As Global.Tormevo.Model.PriceSurveySearchResult

    ''' <summary>
    ''' Set only by the PriceSurvey constructor, and Nothing when the object is built from a search
    ''' result.
    ''' </summary>
    Private m_PriceSurvey As PriceSurvey

#End Region

#Region "Constructors"

    Public Sub New(SearchResult As Global.Tormevo.Model.PriceSurveySearchResult)
        m_SearchResult = SearchResult

    End Sub

    ''' <summary>
    ''' Copies the ID, vendor ID, dates, status, filename, UPCs and the vendor-submitted flag.
    ''' Vendor name, WIC ID, peer group, parent, store type and food basket fields are not copied,
    ''' so those properties return whatever a new model result holds.
    ''' </summary>
    Public Sub New(ByVal priceSurveyModel As PriceSurvey)
        ' Handles the contructor in which the VM is being populated by the Price Survey Model.
        m_SearchResult = New Global.Tormevo.Model.PriceSurveySearchResult()

        m_PriceSurvey = priceSurveyModel
        m_SearchResult.ID = priceSurveyModel.ID
        m_SearchResult.VendorID = priceSurveyModel.VendorID
        m_SearchResult.SurveyDate = priceSurveyModel.SurveyDate
        m_SearchResult.EffectiveDate = priceSurveyModel.EffectiveDate
        m_SearchResult.ExpirationDate = priceSurveyModel.ExpirationDate
        m_SearchResult.PriceSurveyStatusID = priceSurveyModel.PriceSurveyStatusID
        ' Writes the name into the new result's existing PriceSurveyStatus object instead of
        ' assigning a status object.
        m_SearchResult.PriceSurveyStatus.Name = priceSurveyModel.PriceSurveyStatus.Name
        m_SearchResult.UploadFilename = priceSurveyModel.UploadFilename
        m_SearchResult.PriceSurveyUpcs = priceSurveyModel.PriceSurveyUpcs
        m_SearchResult.IsVendorSubmitted = priceSurveyModel.IsVendorSubmitted

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nothing unless the PriceSurvey constructor was used, so callers must allow for an empty
    ''' value.
    ''' </summary>
    Public ReadOnly Property PriceSurvey() As PriceSurvey
        Get
            Return m_PriceSurvey
        End Get
    End Property

    Public ReadOnly Property ID() As Integer
        Get
            Return m_SearchResult.ID
        End Get
    End Property

    Public ReadOnly Property VendorID() As Integer
        Get
            Return m_SearchResult.VendorID
        End Get
    End Property

    Public ReadOnly Property VendorWicId() As String
        Get
            Return m_SearchResult.VendorWicId
        End Get
    End Property

    Public ReadOnly Property VendorName() As String
        Get
            Return m_SearchResult.VendorName
        End Get
    End Property

    Public ReadOnly Property SurveyDate() As Date
        Get
            Return m_SearchResult.SurveyDate
        End Get
    End Property

    Public ReadOnly Property EffectiveDate() As Date
        Get
            Return m_SearchResult.EffectiveDate
        End Get
    End Property

    ''' <summary>
    ''' ExpirationDate is nullable here, while SurveyDate and EffectiveDate are plain dates.
    ''' </summary>
    Public ReadOnly Property ExpirationDate() As Nullable(Of Date)
        Get
            Return m_SearchResult.ExpirationDate
        End Get
    End Property

    Public ReadOnly Property PriceSurveyStatusID() As Integer
        Get
            Return m_SearchResult.PriceSurveyStatusID
        End Get
    End Property

    ''' <summary>
    ''' The display text comes from the model rather than being formatted here.
    ''' </summary>
    Public ReadOnly Property PriceSurveyStatusDisplay() As String
        Get
            Return m_SearchResult.PriceSurveyStatusDisplay
        End Get
    End Property

    Public ReadOnly Property UploadFilename() As String
        Get
            Return m_SearchResult.UploadFilename
        End Get
    End Property

    Public ReadOnly Property VendorPeerGroupName() As String
        Get
            Return m_SearchResult.VendorPeerGroupName
        End Get
    End Property

    Public ReadOnly Property VendorParentName() As String
        Get
            Return m_SearchResult.VendorParentName
        End Get
    End Property

    Public ReadOnly Property DaysSinceLastFoodBasketAnalysis() As Nullable(Of Integer)
        Get
            Return m_SearchResult.DaysSinceLastFoodBasketAnalysis
        End Get
    End Property

    Public ReadOnly Property VendorStoreTypeId() As Integer
        Get
            Return m_SearchResult.VendorStoreTypeId
        End Get
    End Property

    Public ReadOnly Property VendorStoreTypeName() As String
        Get
            Return m_SearchResult.VendorStoreTypeName
        End Get
    End Property

    Public ReadOnly Property PriceSurveyUpcs() As ICollection(Of PriceSurveyUpc)
        Get
            Return m_SearchResult.PriceSurveyUpcs
        End Get
    End Property

    ''' <summary>
    ''' Exposes the wrapped model object itself, for callers that need the model type rather than
    ''' this wrapper.
    ''' </summary>
    Public ReadOnly Property PriceSurveySearchResultModel() As Global.Tormevo.Model.PriceSurveySearchResult
        Get
            Return m_SearchResult
        End Get
    End Property

    Public ReadOnly Property IsVendorSubmitted() As Nullable(Of Boolean)
        Get
            Return m_SearchResult.IsVendorSubmitted
        End Get
    End Property

    Public ReadOnly Property IsVendorSubmittedDisplay() As String
        Get
            Return m_SearchResult.IsVendorSubmittedDisplay
        End Get
    End Property

    Public ReadOnly Property FoodBasketAnalysisID() As Nullable(Of Integer)
        Get
            Return m_SearchResult.FoodBasketAnalysisID
        End Get
    End Property

    ''' <summary>
    ''' GetValueOrDefault turns a missing ID into 0. Nothing and 0 both give False, and an ID of 7
    ''' gives True.
    ''' </summary>
    Public ReadOnly Property HasFoodBasketAnalysis() As Boolean
        Get
            Return m_SearchResult.FoodBasketAnalysisID.GetValueOrDefault() > 0
        End Get
    End Property

#End Region
End Class
