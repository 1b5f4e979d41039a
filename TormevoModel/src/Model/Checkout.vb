Namespace Tormevo.Model

    ''' <summary>
    ''' Checkout record, as the view models read it.
    ''' </summary>
    Public Class Checkout
        Inherits ModelBase

        Public Property ClinicCheckouts As List(Of Object)
        Public Property MachineName As String
        Public Property CheckOutDate As Date
        Public Property CheckInDate As Date?
        Public Property CheckInByAppUserID As Integer?

        ' The check-outs still open, of that machine (Nothing: of every machine).
        Public Shared Function GetAllCheckouts(MachineName As String) As List(Of Checkout)
            Return DataServicesFactory.GetDataSyncDataservice().GetCheckouts().Where(Function(c) MachineName Is Nothing OrElse String.Equals(c.MachineName, MachineName, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        ' Records the check-ins (CheckInDate and CheckInByAppUserID set by the caller).
        Public Shared Sub ForceCheckIn(Checkouts As List(Of Checkout))
            DataServicesFactory.GetDataSyncDataservice().SaveCheckouts(Checkouts)
        End Sub

    End Class

End Namespace
