''' <summary>
''' Wraps a model vendor search result in a read-only view object for lists and grids. Nearly every
''' property passes one field of the wrapped model straight through. The exceptions are Name and
''' WicIDPlusName, which compose their text from the model's name and WIC ID. The mode given at
''' construction decides whether Name shows the plain name or the combined form. Nothing here
''' changes the wrapped model.
''' </summary>
Public Class VendorSearchResult

#Region "Constructor"

    ''' <summary>
    ''' The result is stored without a null check. Every property dereferences it, so passing
    ''' Nothing fails with a NullReferenceException on the first property read.
    ''' </summary>
    Public Sub New(ByVal SearchResult As Model.VendorSearchResult, Optional ByVal NameMode As VendorSearchResultNameMode = VendorSearchResultNameMode.Default)
        m_SearchResult = SearchResult
        m_NameMode = NameMode
    End Sub

#End Region

#Region "Property Declarations"

    ''' <summary>
    ''' Default and Name share the value 0, so they are the same mode. Only WicIDPlusName changes
    ''' what Name returns.
    ''' </summary>
    Public Enum VendorSearchResultNameMode
        [Default] = 0
        Name = 0
        WicIDPlusName = 1
    End Enum

    Private m_SearchResult As Model.VendorSearchResult
    Private m_NameMode As VendorSearchResultNameMode

#End Region

#Region "Properties"

    Public ReadOnly Property ID() As Integer
        Get
            Return m_SearchResult.ID
        End Get
    End Property

    Public ReadOnly Property WicID() As String
        Get
            Return m_SearchResult.WicID
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Select Case m_NameMode

                Case VendorSearchResultNameMode.WicIDPlusName
                    Return GetWicIDPlusName()

                ' Any mode other than WicIDPlusName, including values outside the enum, falls back
                ' to the plain name.
                Case Else
                    Return GetName()

            End Select

        End Get
    End Property

    Public ReadOnly Property PeerGroup() As String
        Get
            Return m_SearchResult.PeerGroup
        End Get
    End Property

    Public ReadOnly Property LocalAgency() As String
        Get
            Return m_SearchResult.LocalAgency
        End Get
    End Property

    Public ReadOnly Property Parent() As String
        Get
            Return m_SearchResult.Parent
        End Get
    End Property

    Public ReadOnly Property GeographicArea() As String
        Get
            Return m_SearchResult.GeographicAreaName
        End Get
    End Property

    Public ReadOnly Property StatusDisplay() As String
        Get
            Return m_SearchResult.StatusDisplay
        End Get
    End Property

    Public ReadOnly Property IsEligibleForPriceSurveyCascade() As Boolean
        Get
            Return m_SearchResult.IsEligibleForPriceSurveyCascade
        End Get
    End Property

    ''' <summary>
    ''' Hands back the wrapped model object itself, for callers that need members this wrapper does
    ''' not expose.
    ''' </summary>
    Public ReadOnly Property VendorSearchResultModel() As Model.VendorSearchResult
        Get
            Return m_SearchResult
        End Get
    End Property

    Public ReadOnly Property FullAddress() As String
        Get
            Return m_SearchResult.FullAddress
        End Get
    End Property

    Public ReadOnly Property ContactName() As String
        Get
            Return m_SearchResult.ContactName
        End Get
    End Property

    Public ReadOnly Property ContactFirstName() As String
        Get
            Return m_SearchResult.ContactFirstName
        End Get
    End Property

    Public ReadOnly Property ContactLastName() As String
        Get
            Return m_SearchResult.ContactLastName
        End Get
    End Property

    Public ReadOnly Property ContactTitle() As String
        Get
            Return m_SearchResult.ContactTitle
        End Get
    End Property

    Public ReadOnly Property ContactEmailAddress() As String
        Get
            Return m_SearchResult.ContactEmailAddress
        End Get
    End Property

    ''' <summary>
    ''' Passes the nullable value through, so an unset flag stays Nothing rather than becoming
    ''' False.
    ''' </summary>
    Public ReadOnly Property DoNotContact() As Boolean?
        Get
            Return m_SearchResult.DoNotContact
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return m_SearchResult.IsReadOnly
        End Get
    End Property

    Public ReadOnly Property LocalAgencyID() As Integer?
        Get
            Return m_SearchResult.LocalAgencyID
        End Get
    End Property

    ''' <summary>
    ''' Always returns the combined form, whatever NameMode was chosen.
    ''' </summary>
    Public ReadOnly Property WicIDPlusName() As String
        Get
            Return GetWicIDPlusName()
        End Get
    End Property

    Private Function GetName() As String
        Return m_SearchResult.Name
    End Function

    Private Function GetWicIDPlusName() As String
        ' For a model name of "Corner Market" and a WicID of "A12", this gives "Corner Market
        ' (A12)". A Nothing WicID leaves empty parentheses.
        Return String.Format("{0} ({1})", m_SearchResult.Name, m_SearchResult.WicID)
    End Function

#End Region


End Class

''' <summary>
''' A plain ID and display-name pair used for local agency choices in price survey searches. Its
''' auto-properties raise no change notifications of their own.
''' </summary>
Public Class PriceSurveySearchLocalAgency
    Inherits ViewModelBase

    Public Property ID As Integer

    Public Property DisplayName As String

End Class

''' <summary>
''' The peer group counterpart to the local agency item: an ID and a name. Like that class, it does
''' not notify when its values change.
''' </summary>
Public Class PriceSurveySearchPeerGroup
    Inherits ViewModelBase

    Public Property ID As Integer

    Public Property Name As String

End Class
