Namespace Tormevo.Model
    ''' <summary>
    ''' Staff Event WICStaff Search Criteria record, as the view models read it.
    ''' </summary>
    Public Class StaffEventWICStaffSearchCriteria
        Public Property ClinicIDs As List(Of Integer)
        Public Property LocalAgencyIDs As List(Of Integer)
        Public Property LocationContext As LocationContext
        Public Property StaffFirstName As String
        Public Property IsFirstNameExact As Boolean
        Public Property StaffLastName As String
        Public Property IsLastNameExact As Boolean
        Public Property SateAgencyID As Integer
    End Class
End Namespace
