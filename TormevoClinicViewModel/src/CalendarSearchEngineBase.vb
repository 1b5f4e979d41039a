' Common base for calendar search engines, each turning criteria into a day summary. Every
' instance registers itself in a shared list, letting other code look up a live engine by type.
Imports Microsoft.Practices.Composite.Presentation

Public MustInherit Class CalendarSearchEngineBase
    Inherits ViewModelBase

#Region "Events"

    Class SearchCompleted
        Inherits Microsoft.Practices.Composite.Presentation.Events.CompositePresentationEvent(Of System.Object)
    End Class

#End Region '"Events"

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        ' Runs in the base constructor, so an engine is listed before its derived constructor body
        ' has run.
        ActiveSearchEngines.Add(Me)
    End Sub

#End Region '"Constructor"

#Region "Methods"

    Public MustOverride Function Search(ByVal Criteria As CalendarSearchCriteriaBase) As SummaryDaySummary

#End Region '"Methods"

#Region "Properties"

    Public Shared ReadOnly Property ActiveSearchEngines As Collections.Generic.IList(Of CalendarSearchEngineBase)
        Get
            Return m_ActiveSearchEngines
        End Get
    End Property
    Private Shared m_ActiveSearchEngines As Collections.Generic.IList(Of CalendarSearchEngineBase) = New List(Of CalendarSearchEngineBase)

    Public Shared Function [GetSearchActiveSearchEngineOfType](Of T As CalendarSearchEngineBase)() As T
        ' Returns the first registered engine of type T or a subclass, or Nothing when none
        ' matches; the TypeOf test keeps the DirectCast from failing.
        Return DirectCast(ActiveSearchEngines.FirstOrDefault(Function(x) TypeOf (x) Is T), T)
    End Function

#End Region '"Properties"

End Class
