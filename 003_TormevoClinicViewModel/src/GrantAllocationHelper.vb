''' <summary>
''' One allocation of a grant to a fund, with the fiscal years it may be allocated in.
''' </summary>
Public Class GrantAllocationHelper
    Inherits ViewModelBase
End Class
