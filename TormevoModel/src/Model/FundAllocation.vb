Namespace Tormevo.Model

    ''' <summary>
    ''' Fund allocation record, as the view models read it.
    ''' </summary>
    Public Class FundAllocation
        Inherits ModelBase

        Public Property FiscalYearID As Integer
        Public Property FundAllocationDetailClinics As List(Of FundAllocationDetailClinic)
        Public Property FundAllocationDetails As List(Of FundAllocationDetail)
        Public Property FundID As Integer
        Public Property IsPublished As Boolean
        Public Property StateAllocation As Integer
        Public Property Version As String

    End Class

End Namespace
