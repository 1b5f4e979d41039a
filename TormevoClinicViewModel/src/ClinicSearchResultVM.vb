' Presents one clinic search result row as read-only display values, passing most fields through
' unchanged and formatting the street address into a single line. It has no base view model, so it
' raises no change notifications and each property reads the row it was given at construction.
Imports Tormevo.Clinic.Model.Clinic
Imports Tormevo.Framework.Formatting

Public Class ClinicSearchResultVM

#Region " Class Members "
    Dim m_SearchResult As Tormevo.Model.ClinicSearch_Result

#End Region

#Region " Constructor "
    Public Sub New(ByVal SearchResult As Tormevo.Model.ClinicSearch_Result)
        m_SearchResult = SearchResult
    End Sub
#End Region

#Region " Public Instance Properties "
    Public ReadOnly Property ID As Integer
        Get
            Return m_SearchResult.ID
        End Get
    End Property


    Public ReadOnly Property AlternateId As String
        Get
            Return m_SearchResult.AlternateId
        End Get
    End Property


    Public ReadOnly Property ClinicName As String
        Get
            Return m_SearchResult.ClinicName
        End Get
    End Property

    Public ReadOnly Property PhysicalAddress As String
        Get
            ' With no first street line the whole address shows as empty, even if city, state or
            ' ZIP are present; otherwise all five parts go to AddressFormat for single-line text.
            If String.IsNullOrEmpty(m_SearchResult.StreetAddress1) Then
                Return String.Empty
            Else
                Dim FormattedAddress As New AddressFormat(m_SearchResult.StreetAddress1, m_SearchResult.StreetAddress2, m_SearchResult.City, m_SearchResult.State, m_SearchResult.ZipCode)
                Return FormattedAddress.FormatSingleLineForText
            End If
        End Get

    End Property
    Public ReadOnly Property TelephoneNumber As String
        Get
            Return m_SearchResult.Number
        End Get
    End Property

    Public ReadOnly Property ContactPersonName As String
        Get
            Return m_SearchResult.ContactName
        End Get

    End Property

    Public ReadOnly Property ContactPersonPrimaryTelephone As String
        Get
            Return m_SearchResult.ContactNumber
        End Get
    End Property
#End Region

End Class
