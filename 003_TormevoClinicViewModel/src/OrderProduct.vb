''' <summary>
''' Screen that orders products for an inventory transfer request; SetReRunSearchFlag asks the
''' request search to run again when it is shown next.
''' </summary>
Public Class OrderProduct
    Inherits ViewModelBase

    Public Event SetReRunSearchFlag()
End Class
