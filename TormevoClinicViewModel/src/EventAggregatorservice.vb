' Holds one EventAggregator, created when the module is first used, shared through EventService.
Imports Microsoft.Practices.Composite.Events

Public Module EventAggregatorservice
	Private m_EventAggregator As New EventAggregator
	Public ReadOnly Property EventService As EventAggregator
		Get
			Return m_EventAggregator
		End Get
	End Property
End Module
