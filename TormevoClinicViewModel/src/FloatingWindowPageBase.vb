Imports Tormevo.ViewModel.Interfaces
Imports System.Windows

''' <summary>
''' Declares a public class with an empty body, naming no base type, interfaces or members of its
''' own.
''' </summary>
Public Class FloatingWindowPageBase

End Class
