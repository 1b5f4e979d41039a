Namespace Tormevo.Model

    ''' <summary>
    ''' A room of a clinic with the appointments it holds, for the clinic dashboard.
    ''' </summary>
    Public Class ClinicRoom
        Inherits ModelBase

        ''' <summary>
        ''' One appointment booked in the room.
        ''' </summary>
        Public Class ClinicRoomDetail
            Public Property AppointmentTime As Date
        End Class

        Public Property ClinicRoomDetails As List(Of Object)
        Public Property ClinicRoomName As String

    End Class

End Namespace
