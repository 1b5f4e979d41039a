Namespace Tormevo.Model

    ''' <summary>
    ''' Asks the vendor service to create or update the vendor in the EBT system.
    ''' </summary>
    Public Class EBTUpdateVendorRequest

        Public Property VendorID As Integer
        ''' <summary>True when sent from an offline (disconnected) server.</summary>
        Public Property IsDisconnected As Boolean

    End Class

End Namespace
