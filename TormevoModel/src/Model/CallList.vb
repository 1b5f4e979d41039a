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

        Public Property Age As Age
        Public Property CallListAddDate As Date
        Public Property CertificationID As Integer
        Public Property Email As String
        Public Property IndividualID As Integer
        Public Property IndividualName As String
        Public Property IsNotificationQueued As Boolean
        Public Property IsVOC As Boolean
        Public Property LastNotificationDate As Date
        Public Property LastNotificationIsEmail As String
        Public Property LastNotificationIsMail As Object
        Public Property LastNotificationIsPhone As Phone
        Public Property ParentGuardianName As String
        Public Property Phone As Phone
        Public Property RemovalDate As Date
        Public Property RemovalReason As Object
        Public Property WicCategory As WicCategory
        Public Property lkWaitListRemovalReasonID As Integer?
        Public Property Address As String

    End Class

End Namespace
