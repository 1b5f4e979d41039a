Namespace Tormevo.Model

    ''' <summary>
    ''' A navigation page and whether a family's visit goes to it in the clinic room; InUse when
    ''' another room of the clinic has it already.
    ''' </summary>
    Public Class NavPagesByClinicRoom
        Inherits ModelBase

        Public Property ClinicRoomID As Integer
        Public Property NavPageID As Integer
        Public Property NavPageName As String
        Public Property Selected As Boolean
        ''' <summary>Another room of the same clinic has the page.</summary>
        Public Property InUse As Boolean

        ''' <summary>Every navigation page, each marked Selected when the room has it and InUse when another room of the clinic has it.</summary>
        Public Shared Function GetNavPages(ClinicRoomID As Integer) As List(Of NavPagesByClinicRoom)
            Return DataServicesFactory.GetAppointmentDataService().GetNavPagesByClinicRoom(ClinicRoomID)
        End Function

        ''' <summary>Makes the selected pages, and only those, the room's.</summary>
        Public Shared Sub SaveNavPages(ClinicRoomID As Integer, NavPages As List(Of NavPagesByClinicRoom))
            DataServicesFactory.GetAppointmentDataService().SaveNavPagesByClinicRoom(ClinicRoomID, NavPages.Where(Function(p) p.Selected).Select(Function(p) p.NavPageID).ToList())
        End Sub

    End Class

End Namespace
