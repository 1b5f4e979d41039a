''' <summary>
''' One individual of a nutrition education class being created, with whether they take part.
''' </summary>
Public Class IndividualClassItem
    Inherits ViewModelBase
End Class
