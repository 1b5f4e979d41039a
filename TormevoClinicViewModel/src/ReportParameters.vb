' Collects named report parameters, each holding a list of string values. The constructor seeds
' every instance with the logged-in user's ID and the local UTC offset. Add, AddList and AddRange
' then append further items. None of them checks for an existing name, so a name added twice
' appears twice in the list.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports Tormevo.Model

Public Class ReportParameters

	Public Sub New()
		'Default Parameters
           Me.Add("pUserID", CType(AppUser.LoggedInUser, ModelBase).ID.ToString())
           ' GetUtcOffset returns a TimeSpan, so the value is its text form; for example, five
           ' hours behind UTC gives -05:00:00.
           Me.Add("pTimeZone", System.TimeZone.CurrentTimeZone.GetUtcOffset(Date.Today).ToString())
	End Sub

	Private m_ReportParameterList As List(Of ReportParameterItem)
	Public Property ReportParameterList() As List(Of ReportParameterItem)
		Get
			' The list is created on first read, including after the setter has assigned Nothing,
			' so callers never get Nothing back.
			If m_ReportParameterList Is Nothing Then
				m_ReportParameterList = New List(Of ReportParameterItem)
			End If
			Return m_ReportParameterList
		End Get
		Set(ByVal value As List(Of ReportParameterItem))
			m_ReportParameterList = value
		End Set
	End Property

	Public Sub Add(ByVal _ReportParameterName As String, ByVal _ReportParameterValue As String)
		Dim ReportParameter As New ReportParameterItem
		ReportParameter.ItemName = _ReportParameterName
		ReportParameter.ItemValues.Add(_ReportParameterValue)
		ReportParameterList.Add(ReportParameter)

	End Sub

	Public Sub AddList(ByVal _ReportParameterName As String, ByVal _ReportParameterValueList As IEnumerable)
		Dim ReportParameter As New ReportParameterItem
		ReportParameter.ItemName = _ReportParameterName

		' Each element is stored through ToString, so a Nothing element would throw here.
		For Each value In _ReportParameterValueList
			ReportParameter.ItemValues.Add(value.ToString)
		Next

		ReportParameterList.Add(ReportParameter)
	End Sub

	Public Sub AddRange(ByVal _ReportParameterName As String, ByVal ParamArray _ReportParameterValueRange() As String)
		Dim ReportParameter As New ReportParameterItem
		ReportParameter.ItemName = _ReportParameterName
		ReportParameter.ItemValues.AddRange(_ReportParameterValueRange)
		ReportParameterList.Add(ReportParameter)
	End Sub

End Class

Public Class ReportParameterItem
	Public Sub New()
	End Sub

	Public ItemName As String
	Public ItemValues As New List(Of String)
End Class
