Namespace Tormevo.Model

    ''' <summary>
    ''' A navigation page and whether an appointment of the type opens on it.
    ''' </summary>
    Public Class NavPagesByAppointmentType
        Inherits ModelBase

        Public Property AppointmentTypeID As Integer
        Public Property NavPageID As Integer
        Public Property NavPageName As String
        Public Property Selected As Boolean

        ''' <summary>Every navigation page, each marked Selected when the appointment type uses it.</summary>
        Public Shared Function GetNavPages(AppointmentTypeID As Integer) As List(Of NavPagesByAppointmentType)
            Return DataServicesFactory.GetAppointmentDataService().GetNavPagesByAppointmentType(AppointmentTypeID)
        End Function

        ''' <summary>Makes the selected pages, and only those, the appointment type's.</summary>
        Public Shared Sub SaveNavPages(AppointmentTypeID As Integer, NavPages As List(Of NavPagesByAppointmentType))
            DataServicesFactory.GetAppointmentDataService().SaveNavPagesByAppointmentType(AppointmentTypeID, NavPages.Where(Function(p) p.Selected).Select(Function(p) p.NavPageID).ToList())
        End Sub

    End Class

End Namespace
