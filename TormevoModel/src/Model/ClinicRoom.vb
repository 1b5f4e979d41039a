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
            Public Property AppointmentID As Integer
            Public Property AppointmentMadeTypeID As Integer
            Public Property AppointmentMadeTypeName As String
            Public Property AppointmentTime As Date
            Public Property AppointmentType As String
            Public Property AppointmentTypeID As Integer
            Public Property CheckInTime As Date?
            Public Property FamilyID As Integer
            Public Property IndividualID As Integer
            Public Property IsOnlineApplicant As Boolean
            Public Property IsWalkIn As Boolean
            ''' <summary>The individual's name.</summary>
            Public Property Name As String
            ''' <summary>The page the family's visit goes to next.</summary>
            Public Property NextNavPageID As Integer
            Public Property OnlineApplicantStatusID As Integer?
            Public Property ParentGuardian1Name As String
            Public Property SpecialNeed As String
            Public Property WicStaffName As String
        End Class

        Public Property ClinicID As Integer
        Public Property ClinicRoomDetails As List(Of ClinicRoomDetail)
        Public Property ClinicRoomName As String


        Public Shared Function GetByClinicID(ClinicID As Integer) As List(Of ClinicRoom)
            Return DataServicesFactory.GetAppointmentDataService().GetClinicRoomsByClinicID(ClinicID)
        End Function

        Public Shared Function GetClinicRoombyID(ID As Integer) As ClinicRoom
            Return DataServicesFactory.GetAppointmentDataService().GetClinicRoomByID(ID)
        End Function

        ''' <summary>The clinic's rooms with the appointments each holds from StartTime to EndTime.</summary>
        Public Shared Function GetByClinicIDWithDetails(ClinicID As Integer, StartTime As Date, EndTime As Date) As List(Of ClinicRoom)
            Return DataServicesFactory.GetAppointmentDataService().GetClinicRoomsWithDetails(ClinicID, StartTime, EndTime)
        End Function
    End Class

End Namespace
