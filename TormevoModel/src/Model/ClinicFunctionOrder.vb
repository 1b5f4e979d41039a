Namespace Tormevo.Model

    ''' <summary>
    ''' Clinic function order record, as the view models read it.
    ''' </summary>
    Public Class ClinicFunctionOrder
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property DisplayOrder As Integer
        Public Property NavPage As NavPage
        Public Property NavPageID As Integer
        Public Property StateAgencyID As Integer

        ''' <summary>
        ''' The certification function orders of the clinic (0: the state agency's own order), in
        ''' display order, each with its navigation page.
        ''' </summary>
        Public Shared Function GetClinicCertificationFunctionOrders(ClinicID As Integer, StateAgencyID As Integer) As List(Of ClinicFunctionOrder)
            Return DataServicesFactory.GetCommonDataservice().GetClinicFunctionOrders(ClinicID, StateAgencyID)
        End Function

    End Class

End Namespace
