''' <summary>
''' One dashboard group being edited on the edit dashboard screens: its description, icon,
''' display order and links. The screen re-sorts the groups on UpdateGroupDisplayOrder and marks
''' itself dirty on UpdatePageIsDirty.
''' </summary>
Public Class DashboardUnit
    Inherits ViewModelBase

    Public Event UpdateGroupDisplayOrder(ByVal NewDisplayOrder As Integer)
    Public Event UpdatePageIsDirty()
End Class
