''' <summary>
''' The print dialog the communication screens print through (also used by PrintLabels).
''' </summary>
Partial Public Class VendorCommunication

    ''' <summary>A new print dialog, not shown; it is never Nothing.</summary>
    Public Shared Function GetPrintDialog() As PrintDialog
        Return VendorPrintVerification.GetPrintDialog()
    End Function

End Class
