''' <summary>
''' Screen of one investigation of a vendor (its compliance buys, monitoring visits, inventory
''' audits and the violations they found).
''' </summary>
Public Class VendorInvestigation
    Inherits ViewModelBase

    ''' <summary>Shows that investigation.</summary>
    Public Sub New(ByVal Investigation As Model.Investigation)
        Me.Investigation = Investigation
    End Sub

    ''' <summary>The investigation shown.</summary>
    Public Property Investigation As Model.Investigation

    ''' <summary>ID of the investigation shown; 0 when there is none.</summary>
    Public ReadOnly Property InvestigationID As Integer
        Get
            Return If(Investigation Is Nothing, 0, Investigation.ID)
        End Get
    End Property

End Class
