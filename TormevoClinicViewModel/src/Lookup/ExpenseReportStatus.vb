' Gives an expense-report status model the lookup shape. The constructor keeps the model in the
' inherited base, and ExpenseReportStatusModel returns it cast, or Nothing.
Namespace Lookup
Public Class ExpenseReportStatus
    Inherits LookupBase

#Region " Properties "

	Public ReadOnly Property ExpenseReportStatusModel() As Tormevo.Model.Lookup.ExpenseReportStatus
		Get
			Return CType(Me.m_LookupBase, Tormevo.Model.Lookup.ExpenseReportStatus)
		End Get
	End Property

#End Region
#Region " Constructors "

	Public Sub New(ByVal ExpenseReportStatus As Tormevo.Model.Lookup.ExpenseReportStatus)
		m_LookupBase = ExpenseReportStatus
	End Sub

#End Region
End Class
End Namespace
