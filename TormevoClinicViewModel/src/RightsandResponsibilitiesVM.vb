''' <summary>
''' The rights and responsibilities a participant is read and signs.
''' </summary>
Public Class RightsandResponsibilitiesVM
    Inherits ViewModelBase
End Class
