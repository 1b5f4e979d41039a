''' <summary>
''' The home screen a user lands on after signing in or choosing a work location; login,
''' password and shell screens navigate to "Dashboard" with a new one of these.
''' </summary>
Public Class Dashboard
    Inherits ViewModelBase

End Class
