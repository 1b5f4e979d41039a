''' <summary>
''' The information of a family shown on the transfer and event screens.
''' </summary>
Public Class FamilyInformation
    Inherits ViewModelBase
End Class
