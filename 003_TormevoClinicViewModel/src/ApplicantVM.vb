''' <summary>
''' Screen that adds a new family (applicant) from the dashboard or the master calendar.
''' FamilySaveSuccessful hands over the saved family; ShowClinicMasterCalendar asks to open the
''' calendar for it.
''' </summary>
Public Class ApplicantVM
    Inherits ViewModelBase

    Public Event FamilySaveSuccessful(ByVal sender As Object, ByVal e As SelectFamiltyEventArgs)
    Public Event ShowClinicMasterCalendar(ByVal Value As Object)
End Class
