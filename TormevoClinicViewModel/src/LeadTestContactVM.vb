''' <summary>
''' One lead test contact of a participant, as listed in the anthropometric and bloodwork summary.
''' </summary>
Public Class LeadTestContactVM
    Inherits ViewModelBase
End Class
