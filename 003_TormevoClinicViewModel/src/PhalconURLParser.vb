''' <summary>
''' Reads a page request that arrives as a URL and tells which page, and with which values, the shell should open.
''' </summary>
Public Class PhalconURLParser
    Inherits ViewModelBase
End Class
