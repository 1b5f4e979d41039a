''' <summary>
''' The configured costs and fees used to build an EBCI invoice; UpdateValues is raised when they change.
''' </summary>
Public Class ConfigRequirementsEBCI
    Inherits ViewModelBase

    Public Event UpdateValues()
End Class
