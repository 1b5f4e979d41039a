Namespace Tormevo.Model
    ''' <summary>
    ''' Pending List record, as the view models read it.
    ''' </summary>
    Public Class PendingList
        Inherits ModelBase

        Public Property Comments As String
        ''' <summary>
        ''' The three reason IDs are nullable, but the dates and user IDs beside them are not, so
        ''' unset ones read as their type's default value.
        ''' </summary>
        Public Property ctPendingListStatusID As Integer
        Public Property DateAdded As Date
        Public Property lkPendingListRemovedReasonID As Integer?
        Public Property RemovedDate As Date
        Public Property RemovedByID As Integer
        Public Property lkPendingListClearReasonID As Integer?
        Public Property lkPendingListOverrideReasonID As Integer?
        Public Property AppointmentID As Integer
        Public Property OverrideDate As Date
        Public Property OverridedByID As Integer
    End Class
End Namespace
