' Inherits CalendarFilterBase and overrides InitializeFilters only to call the base version, so it
' filters exactly as the base class does.
Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.Model.MetaData
Imports Tormevo.Framework.Model
Imports Tormevo.Framework.ServiceModel

Public Class CalendarFilterTest
    Inherits CalendarFilterBase

    Protected Overrides Sub InitializeFilters()
        MyBase.InitializeFilters()
    End Sub

End Class
