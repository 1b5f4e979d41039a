Namespace Tormevo.Model

    ''' <summary>
    ''' When the family of an appointment was checked in at the clinic and checked out again.
    ''' </summary>
    Public Class AppointmentTiming
        Inherits ModelBase

        Public Property AppointmentID As Integer
        Public Property ClinicID As Integer
        Public Property FamilyID As Integer
        Public Property CheckInTime As Date?
        Public Property CheckOutTime As Date?

        ''' <summary>Checks the family in for those appointments at that time.</summary>
        Public Shared Sub CheckInFamily(ClinicID As Integer, AppointmentIDs As List(Of Integer), FamilyID As Integer, CheckInTime As Date)
            DataServicesFactory.GetAppointmentDataService().CheckInAppointments(ClinicID, AppointmentIDs, FamilyID, CheckInTime)
        End Sub

        ''' <summary>Checks those appointments out at that time.</summary>
        Public Shared Sub CheckOutFamily(ClinicID As Integer, AppointmentIDs As List(Of Integer), CheckOutTime As Date)
            DataServicesFactory.GetAppointmentDataService().CheckOutAppointments(ClinicID, AppointmentIDs, CheckOutTime)
        End Sub

    End Class

End Namespace
