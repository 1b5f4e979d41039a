''' <summary>
''' Thread-safe observable collection of Node that adds no members.
''' </summary>
Public Class NodeList
    Inherits Tormevo.Framework.ThreadSafeObservableCollection(Of Node)

End Class
