' Carries one Name string, used as list items such as SelectedAssets.
Imports Tormevo.Framework.ViewModels.ViewModel

Public Class DisplayStringValue
    Public Property Name As String
End Class
