''' <summary>
''' Contract for views that report whether they may be cached.
''' </summary>
Public Interface IView

    Property IsCachable As Boolean

End Interface
