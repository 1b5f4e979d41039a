''' <summary>
''' Subclasses CalendarInitialContextBase without adding or overriding anything, so it behaves
''' exactly like its base.
''' </summary>
Public Class CalendarInitialContextTest
    Inherits CalendarInitialContextBase
End Class
