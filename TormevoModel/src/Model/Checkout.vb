Namespace Tormevo.Model

    ''' <summary>
    ''' Checkout record, as the view models read it.
    ''' </summary>
    Public Class Checkout
        Inherits ModelBase

        Public Property ClinicCheckouts As List(Of ClinicCheckout)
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

        ''' <summary>
        ''' The check-outs of that machine that a user checked in by force while the machine still
        ''' held them (its database must be cleaned up).
        ''' </summary>
        Public Shared Function GetForcedCheckIns(MachineName As String) As List(Of Checkout)
            Return DataServicesFactory.GetDataSyncDataservice().GetForcedCheckIns(MachineName)
        End Function

    End Class

    ''' <summary>
    ''' One clinic of a check-out.
    ''' </summary>
    Public Class ClinicCheckout
        Inherits ModelBase

        Public Property CheckoutID As Integer
        Public Property ClinicID As Integer
        Public Property Clinic As Clinic

    End Class

End Namespace
