' Adapts a food subcategory authorization into text fields that an edit screen can bind to, then
' builds a new authorization from those fields. The constructor formats the model's dates and
' fluid ounces as strings, and the setters accept edited text. GetSubcategoryAuthorization parses
' that text back into a model. The ID and subcategory ID are copied in the constructor and only
' read afterwards, so each round trip keeps its identity.
Imports Tormevo.Model

Public Class AuthorizationTimeframe
    Private m_StartDate As String
    Private m_EndDate As String
    Private m_RFO As String
    Private m_AuthorizationID As Integer
    Private m_FoodSubcategoryID As Integer

    ''' <summary>
    ''' A missing end date or fluid-ounce value becomes an empty string, which
    ''' GetSubcategoryAuthorization reads back as Nothing.
    ''' </summary>
    Public Sub New(Timeframe As Model.FoodSubcategoryAuthorization)
        m_StartDate = Timeframe.StartDate.ToShortDateString
        If Timeframe.EndDate.HasValue Then
            m_EndDate = Timeframe.EndDate.Value.ToShortDateString
        Else
            m_EndDate = String.Empty
        End If
        If Timeframe.ReconstitutedFluidOunces IsNot Nothing Then
            ' The "#.##" format rounds to at most two decimals, so 12.345 becomes "12.35" and 8.0
            ' becomes "8". Zero formats as an empty string, so it also comes back as Nothing.
            m_RFO = CDec(Timeframe.ReconstitutedFluidOunces).ToString("#.##")
        Else
            m_RFO = String.Empty
        End If
        m_AuthorizationID = Timeframe.ID
        m_FoodSubcategoryID = Timeframe.FoodSubcategoryID
    End Sub

    Public Property StartDate As String
        Get
            Return m_StartDate
        End Get
        Set(ByVal value As String)
            m_StartDate = value
        End Set
    End Property

    Public Property EndDate As String
        Get
            Return m_EndDate
        End Get
        Set(ByVal value As String)
            m_EndDate = value
        End Set
    End Property

    Public Property RFO As String
        Get
            Return m_RFO
        End Get
        Set(ByVal value As String)
            m_RFO = value
        End Set
    End Property

    Public ReadOnly Property AuthorizationID As Integer
        Get
            Return m_AuthorizationID
        End Get
    End Property
    Public ReadOnly Property FoodSubcategoryID As Integer
        Get
            Return m_FoodSubcategoryID
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh model object rather than changing the one passed to the constructor.
    ''' </summary>
    Public Function GetSubcategoryAuthorization() As Model.FoodSubcategoryAuthorization
        Dim Timeframe As New Model.FoodSubcategoryAuthorization
        ' CDate and CDec parse with the current culture and throw InvalidCastException on text
        ' they cannot read, so edited values must stay parseable.
        Timeframe.StartDate = CDate(m_StartDate)
        If m_EndDate.Length > 0 Then
            Timeframe.EndDate = CDate(m_EndDate)
        Else
            Timeframe.EndDate = Nothing
        End If
        If m_RFO.Length > 0 Then
            Timeframe.ReconstitutedFluidOunces = CDec(m_RFO)
        Else
            Timeframe.ReconstitutedFluidOunces = Nothing
        End If
        Timeframe.ID = m_AuthorizationID
        Timeframe.FoodSubcategoryID = m_FoodSubcategoryID
        Return Timeframe
    End Function
End Class
