Namespace Tormevo.Model

    ''' <summary>
    ''' Formula warehouse issuance record, as the view models read it.
    ''' </summary>
    Public Class FormulaWarehouseIssuance
        Inherits ModelBase

        Public Property AppPermissionCode As Integer
        Public Property Formulas As List(Of Object)
        Public Property IssuanceSummary As List(Of Object)
        Public Property OnFormulaIssuedQuantityChanged As String
        Public Property PageIsDirty As String
        Public Property ValidationErrors As String

    End Class

End Namespace
