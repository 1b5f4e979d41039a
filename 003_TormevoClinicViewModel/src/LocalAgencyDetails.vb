''' <summary>
''' Screen with the details of a local agency: its clinics, staff FTE and contacts.
''' </summary>
Public Class LocalAgencyDetails
    Inherits ViewModelBase
End Class
