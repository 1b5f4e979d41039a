''' <summary>
''' Reads a page request that arrives as a URL and tells which page, and with which values, the shell should open.
''' </summary>
Public Class PhalconURLParser
    Inherits ViewModelBase

    Public Property UserName As String
    Public Property ClinicID As Integer
    Public Property RequestedPage As String
    Public Property MessageControlID As String
    ''' <summary>The participant's ID in this system; empty when the request names none.</summary>
    Public Property TormevoID As String
    Public Property PhalconID As String
    Public Property CHRNumber As String
End Class
