''' <summary>
''' Screen of a monitoring visit to a vendor.
''' </summary>
Public Class VendorMonitoringVisit
    Inherits ViewModelBase

    ''' <summary>Shows that monitoring visit.</summary>
    Public Sub New(ByVal MonitoringVisit As Model.MonitoringVisit)
        MonitoringVisitModel = MonitoringVisit
    End Sub

    ''' <summary>A new monitoring visit made for the vendor authorization of that ID.</summary>
    Public Sub New(ByVal VendorAuthorizationID As Integer)
        Me.VendorAuthorizationID = VendorAuthorizationID
        MonitoringVisitModel = New Model.MonitoringVisit()
    End Sub

    ''' <summary>The monitoring visit of that ID, opened from the investigation that triggered its violations.</summary>
    Public Sub New(ByVal MonitoringVisitID As Integer, ByVal Investigation As Model.VendorInvestigation)
        MonitoringVisitModel = Model.MonitoringVisit.GetMonitoringVisitByID(MonitoringVisitID)
        Me.Investigation = Investigation
    End Sub

    ''' <summary>The visit shown; a new visit has ID 0.</summary>
    Public Property MonitoringVisitModel As Model.MonitoringVisit

    ''' <summary>The authorization a new visit is made for; 0 when an existing visit is shown.</summary>
    Public Property VendorAuthorizationID As Integer

    ''' <summary>The investigation the visit was opened from; Nothing when not opened from one.</summary>
    Public Property Investigation As Model.VendorInvestigation

    Public ReadOnly Property ID As Integer
        Get
            Return If(MonitoringVisitModel Is Nothing, 0, MonitoringVisitModel.ID)
        End Get
    End Property
End Class
