''' <summary>
''' Screen of one investigation of a vendor (its compliance buys, monitoring visits, inventory
''' audits and the violations they found).
''' </summary>
Public Class VendorInvestigation
    Inherits ViewModelBase

    ''' <summary>
    ''' The page opened by name (the vendor menu's Open Investigation): the current vendor's open investigation, or a
    ''' new one of that vendor when none is open.
    ''' </summary>
    Public Sub New()
        Me.New(If(VendorShell.CurrentVendor Is Nothing, Nothing,
                  If(Model.Investigation.GetExistingOpenInvestigation(VendorShell.CurrentVendor.ID),
                     New Model.Investigation With {.VendorID = VendorShell.CurrentVendor.ID})))
    End Sub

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
