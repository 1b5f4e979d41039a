Namespace Tormevo.Model

    ''' <summary>
    ''' A wait-list call list, as the wait-list screens read it.
    ''' </summary>
    Public Class CallList
        Inherits ModelBase

        ''' <summary>
        ''' Whether the call list is the one in use.
        ''' </summary>
        Public Enum CallListStatus
            CURRENT = 1
            INACTIVE = 2
        End Enum

        Public Property Age As Integer?
        Public Property CallListAddDate As Date
        Public Property CertificationID As Integer
        Public Property Email As String
        Public Property IndividualID As Integer
        Public Property IndividualName As String
        Public Property IsNotificationQueued As Boolean
        Public Property IsVOC As Boolean
        Public Property LastNotificationDate As Date
        Public Property LastNotificationIsEmail As Boolean?
        Public Property LastNotificationIsMail As Boolean?
        Public Property LastNotificationIsPhone As Boolean?
        Public Property ParentGuardianName As String
        Public Property Phone As String
        Public Property RemovalDate As Date
        Public Property RemovalReason As Lookup.WaitListRemovalReason
        Public Property WicCategory As Lookup.WICCategory
        Public Property lkWaitListRemovalReasonID As Integer?
        Public Property Address As String
        Public Property ClinicID As Integer

        ''' <summary>
        ''' The clinic's call list entries with the individual's name, address and latest
        ''' notification filled in: with CURRENT those still waiting, with INACTIVE those removed;
        ''' names filter by the start of the first and last name when given.
        ''' </summary>
        Public Shared Function GetAllWithExtendedProperties(ClinicID As Integer, FirstName As String, LastName As String, Status As CallListStatus) As List(Of CallList)
            Return DataServicesFactory.GetFamilyDataservice().GetCallListsWithExtendedProperties(ClinicID, FirstName, LastName, Status)
        End Function

        ''' <summary>Queues an appointment notification for the entry.</summary>
        Public Shared Sub NotifyForAppointment(CallListID As Integer)
            DataServicesFactory.GetFamilyDataservice().NotifyCallListForAppointment(CallListID)
        End Sub

        ''' <summary>Takes the entry off the call list for that reason, by that user.</summary>
        Public Shared Sub Remove(CallListID As Integer, AppUserID As Integer, WaitListRemovalReasonID As Integer)
            DataServicesFactory.GetFamilyDataservice().RemoveFromCallList(CallListID, AppUserID, WaitListRemovalReasonID)
        End Sub

    End Class

End Namespace
