Imports Microsoft.Practices.Composite.Presentation.Commands
Imports Tormevo.Framework.Model.MetaData
Imports Tormevo.Framework.Model
Imports Tormevo.Framework.ServiceModel

''' <summary>
''' Subclasses CalendarSearchCriteriaBase with no members of its own, so all its state and behavior
''' come from the base class.
''' </summary>
Public Class CalendarSearchCriteriaTest
    Inherits CalendarSearchCriteriaBase

End Class
