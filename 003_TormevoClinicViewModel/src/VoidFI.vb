''' <summary>
''' Screen that voids issued food instruments.
''' </summary>
Public Class VoidFI
    Inherits ViewModelBase
End Class
