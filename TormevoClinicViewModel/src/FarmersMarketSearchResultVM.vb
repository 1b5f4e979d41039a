''' <summary>
''' Wraps one row from the farmers market search so a view can bind to it. Most properties pass the
''' row's values straight through, and the two status properties turn the row's status flags into
''' display text. The wrapper keeps no state apart from the row it was given.
''' </summary>
Public Class FarmersMarketSearchResultVM

    ''' <summary>
    ''' Set only by the constructor and read by every property, so if Nothing is passed in, any
    ''' property access fails.
    ''' </summary>
    Private m_SearchResult As Model.FarmersMarketSearch_Result

    Public Sub New(SearchResult As Model.FarmersMarketSearch_Result)
        m_SearchResult = SearchResult
    End Sub

#Region "Models"
    Public ReadOnly Property MarketID() As Integer
        Get
            Return m_SearchResult.MarketID
        End Get
    End Property


    Public ReadOnly Property MarketStamp() As String
        Get
            Return m_SearchResult.MarketStamp
        End Get
    End Property


    Public ReadOnly Property MarketName() As String
        Get
            Return m_SearchResult.MarketName
        End Get
    End Property

    Public ReadOnly Property MarketStatus() As String
        Get
            ' MarketStatus is tested as a condition: True gives "Active", and any other value
            ' gives "Inactive".
            If m_SearchResult.MarketStatus Then
                Return "Active"
            Else
                Return "Inactive"
            End If
        End Get
    End Property

    Public ReadOnly Property MarketContractBegin() As DateTime
        Get
            Return m_SearchResult.MarketContractBegin
        End Get
    End Property

    Public ReadOnly Property MarketContractEnd() As DateTime
        Get
            Return m_SearchResult.MarketContractEnd
        End Get
    End Property

    Public ReadOnly Property FarmerID() As Integer
        Get
            Return m_SearchResult.FarmerID
        End Get
    End Property


    Public ReadOnly Property FarmerStamp() As String
        Get
            Return m_SearchResult.FarmerStamp
        End Get
    End Property

    Public ReadOnly Property FarmerName() As String
        Get
            Return m_SearchResult.FarmerName
        End Get
    End Property

    Public ReadOnly Property FarmerStatus() As String
        Get
            ' This is the same mapping as MarketStatus, applied to the farmer's status flag.
            If m_SearchResult.FarmerStatus Then
                Return "Active"
            Else
                Return "Inactive"
            End If
        End Get
    End Property

    Public ReadOnly Property FarmerContractBegin() As DateTime
        Get
            Return m_SearchResult.FarmerContractBegin
        End Get
    End Property

    Public ReadOnly Property FarmerContractEnd() As DateTime
        Get
            Return m_SearchResult.FarmerContractEnd
        End Get
    End Property

#End Region 'Models

End Class
