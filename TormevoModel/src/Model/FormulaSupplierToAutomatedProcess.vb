Namespace Tormevo.Model

    ''' <summary>
    ''' The formula supplier an automated processing task (of the formula supplier file type) runs for.
    ''' </summary>
    Public Class FormulaSupplierToAutomatedProcess
        Inherits ModelBase

        Public Property FormulaSupplierID As Integer
        Public Property AutomatedProcessID As Integer

        ''' <summary>Links the task to the supplier, replacing the task's earlier link; returns the link's ID.</summary>
        Public Shared Function InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID As Integer, AutomatedProcessID As Integer) As Integer
            Return DataServicesFactory.GetCommonDataservice().InsertOrUpdateFormulaSupplierToAutomatedProcess(FormulaSupplierID, AutomatedProcessID)
        End Function

        ''' <summary>The link of that task; Nothing when it runs for no supplier.</summary>
        Public Shared Function GetFormulaSupplierToAutomatedProcess(AutomatedProcessID As Integer) As FormulaSupplierToAutomatedProcess
            Return DataServicesFactory.GetCommonDataservice().GetFormulaSupplierToAutomatedProcess(AutomatedProcessID)
        End Function

    End Class

End Namespace
