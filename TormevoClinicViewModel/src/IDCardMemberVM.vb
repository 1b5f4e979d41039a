' Holds the display state of one selectable entry (enabled and selected flags and a text label)
' alongside the parent/guardian/caretaker or proxy record it stands for. All values are plain
' fields that start at their defaults (False or Nothing) and change only through the setters,
' which raise no change notifications.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Public Class IDCardMemberVM
	Inherits ViewModelBase

	#Region "Private Data Section"
		Private m_ParentGuardianCareTaker As ParentGuardianCareTaker
		Private m_Proxy As Proxy
		Private m_IsEnabled As Boolean
		Private m_IsSelected As Boolean
		Private m_Content As String
	#End Region

	#Region "Property Section"
		Public Property IsEnabled As Boolean
			Get
				Return m_IsEnabled
			End Get
			Set(value As Boolean)
				m_IsEnabled = value
			End Set
		End Property

		Public Property IsSelected As Boolean
			Get
				Return m_IsSelected
			End Get
			Set(value As Boolean)
				m_IsSelected = value
			End Set
		End Property

		Public Property Content As String
			Get
				Return m_Content
			End Get
			Set(value As String)
				m_Content = value
			End Set
		End Property

		Public Property ParentGuardianCareTaker() As ParentGuardianCareTaker
			Get
				Return m_ParentGuardianCareTaker
			End Get
			Set(value As ParentGuardianCareTaker)
				m_ParentGuardianCareTaker = value
			End Set
		End Property

		Public Property Proxy() As Proxy
			Get
				Return m_Proxy
			End Get
			Set(value As Proxy)
				m_Proxy = value
			End Set
		End Property

	#End Region

	''' <summary>
	''' Sets nothing, so callers fill the properties after construction.
	''' </summary>
	Public Sub New()

	End Sub
End Class
