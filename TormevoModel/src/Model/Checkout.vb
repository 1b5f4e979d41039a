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

    End Class

End Namespace
