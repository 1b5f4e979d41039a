Imports Tormevo.Common.DateBlocking.Model.Helpers
Imports Tormevo.Framework.My.Resources
Imports System.Windows

''' <summary>
''' Declares a public class with an empty body: no fields, properties or methods are declared in it.
''' </summary>
Public Class ConvertBlockedDatesToBoolByDate

End Class
