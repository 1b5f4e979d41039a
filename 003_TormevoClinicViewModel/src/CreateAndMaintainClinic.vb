''' <summary>
''' Screen that creates a clinic or maintains its details, hours, staff FTE and rooms.
''' </summary>
Public Class CreateAndMaintainClinic
    Inherits ViewModelBase
End Class
