''' <summary>
''' Selector of the program (chart of accounts) levels of a fiscal year.
''' </summary>
Public Class ProgramLevel
    Inherits ViewModelBase
End Class
