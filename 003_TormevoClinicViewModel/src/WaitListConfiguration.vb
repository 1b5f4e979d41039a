''' <summary>
''' The settings of a wait list or call list criteria.
''' </summary>
Public Class WaitListConfiguration
    Inherits ViewModelBase
End Class
