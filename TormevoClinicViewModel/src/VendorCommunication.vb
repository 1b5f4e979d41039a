''' <summary>
''' Screen that sends a communication (a letter or an e-mail from a communication template) to one
''' vendor or to a list of vendors: one individual communication per vendor, each filled from the
''' records the communication is about (authorization step, price survey, monitoring visit, peer
''' group, investigation, price analysis, violation, disqualification, staff event, appeal).
''' </summary>
Public Class VendorCommunication
    Inherits ViewModelBase

    ''' <summary>A communication of that template type to each vendor of the list, about that food basket.</summary>
    Public Sub New(ByVal TemplateType As Model.CommunicationTemplateType, ByVal VendorIDs As List(Of Integer), ByVal FoodBasketID As Integer?)
        Me.TemplateType = TemplateType
        Me.VendorIDs = If(VendorIDs, New List(Of Integer))
        Me.FoodBasketID = FoodBasketID
    End Sub

    ''' <summary>A communication of that template type to each vendor of the list, about that peer group.</summary>
    Public Sub New(ByVal TemplateType As Model.CommunicationTemplateType, ByVal PeerGroupID As Integer?, ByVal IsPopup As Boolean, ByVal VendorIDs As List(Of Integer))
        Me.TemplateType = TemplateType
        Me.PeerGroupID = PeerGroupID
        Me.IsPopup = IsPopup
        Me.VendorIDs = If(VendorIDs, New List(Of Integer))
    End Sub

    ''' <summary>An individual communication to the current vendor (the vendor menus open the view by name once a vendor is current).</summary>
    Public Sub New()
        Me.New(VendorShell.CurrentVendor.ID, Model.CommunicationTemplateType.Individual)
    End Sub

    ''' <summary>A communication of that template type to one vendor, about the records given.</summary>
    Public Sub New(ByVal VendorID As Integer, ByVal TemplateType As Model.CommunicationTemplateType,
                   Optional ByVal VendorAuthorizationStepID As Integer? = Nothing, Optional ByVal VendorPriceSurveyID As Integer? = Nothing,
                   Optional ByVal VendorMonitorVisitID As Integer? = Nothing, Optional ByVal PeerGroupID As Integer? = Nothing,
                   Optional ByVal InvestigationID As Integer? = Nothing, Optional ByVal PriceAnalysisID As Integer? = Nothing,
                   Optional ByVal VendorViolationCmpID As Integer? = Nothing, Optional ByVal VendorDisqualificationID As Integer? = Nothing,
                   Optional ByVal VendorStaffEventID As Integer? = Nothing, Optional ByVal VendorAppealID As Integer? = Nothing)
        Me.TemplateType = TemplateType
        Me.VendorIDs = New List(Of Integer) From {VendorID}
        Me.VendorAuthorizationStepID = VendorAuthorizationStepID
        Me.VendorPriceSurveyID = VendorPriceSurveyID
        Me.VendorMonitorVisitID = VendorMonitorVisitID
        Me.PeerGroupID = PeerGroupID
        Me.InvestigationID = InvestigationID
        Me.PriceAnalysisID = PriceAnalysisID
        Me.VendorViolationCmpID = VendorViolationCmpID
        Me.VendorDisqualificationID = VendorDisqualificationID
        Me.VendorStaffEventID = VendorStaffEventID
        Me.VendorAppealID = VendorAppealID
    End Sub

    Public Property TemplateType As Model.CommunicationTemplateType
    Public Property VendorIDs As List(Of Integer)
    Public Property FoodBasketID As Integer?
    Public Property IsPopup As Boolean
    Public Property VendorAuthorizationStepID As Integer?
    Public Property VendorPriceSurveyID As Integer?
    Public Property VendorMonitorVisitID As Integer?
    Public Property PeerGroupID As Integer?
    Public Property InvestigationID As Integer?
    Public Property PriceAnalysisID As Integer?
    Public Property VendorViolationCmpID As Integer?
    Public Property VendorDisqualificationID As Integer?
    Public Property VendorStaffEventID As Integer?
    Public Property VendorAppealID As Integer?

    Private m_Communications As ObservableCollection(Of VendorCommunicationIndividualPopup)
    ''' <summary>One individual communication per vendor, made the first time it is read.</summary>
    Public ReadOnly Property Communications As ObservableCollection(Of VendorCommunicationIndividualPopup)
        Get
            If m_Communications Is Nothing Then
                m_Communications = New ObservableCollection(Of VendorCommunicationIndividualPopup)
                For Each _VendorID In VendorIDs
                    m_Communications.Add(New VendorCommunicationIndividualPopup(Tormevo.Model.Vendor.GetVendor(_VendorID), TemplateType,
                        VendorAuthorizationStepID, VendorPriceSurveyID, VendorMonitorVisitID, PeerGroupID, InvestigationID,
                        PriceAnalysisID, VendorViolationCmpID, VendorDisqualificationID, VendorStaffEventID, VendorAppealID) With {.VendorCommunicate = Me})
                Next
            End If
            Return m_Communications
        End Get
    End Property

End Class
