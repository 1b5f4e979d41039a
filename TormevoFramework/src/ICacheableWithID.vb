''' <summary>
''' Contract for cached items identified by an ID and a last-modified date.
''' </summary>
Public Interface ICacheableWithID

    Property ID As Integer
    Property LastModifiedDate As Date

End Interface
