''' <summary>
''' One bloodwork contact of a participant, as listed in the anthropometric and bloodwork summary.
''' </summary>
Public Class BloodworkContactVM
    Inherits ViewModelBase
End Class
