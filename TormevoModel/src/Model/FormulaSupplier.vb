Namespace Tormevo.Model

    ''' <summary>
    ''' A formula manufacturer or distributor vendors and the state buy formula from; rebate
    ''' suppliers are the manufacturers the state has rebate contracts with.
    ''' </summary>
    Public Class FormulaSupplier
        Inherits ModelBase

        Public Property Fax As Phone
        Public Property IsActive As Boolean?
        Public Property IsAddressRequired As Boolean
        Public Property Name As String
        Public Property OfficeEmailAddress As String
        Public Property Phone As Phone
        Public Property Address As Address
        Public Property MailingAddressID As Integer?
        Public Property IsRebateSupplier As Boolean

        Public Shared Function GetAllFormulaSuppliers() As List(Of FormulaSupplier)
            Return DataServicesFactory.GetVendorDataservice().GetAllFormulaSuppliers()
        End Function

        Public Shared Function GetAllRebateFormulaSuppliers() As List(Of FormulaSupplier)
            Return GetAllFormulaSuppliers().Where(Function(_S) _S.IsRebateSupplier).ToList()
        End Function

        Public Shared Function GetFormulaSupplierByID(ID As Integer) As FormulaSupplier
            Return DataServicesFactory.GetVendorDataservice().GetFormulaSupplierByID(ID)
        End Function

        ''' <summary>Saves the supplier (a new one when ID is 0) and returns it as saved.</summary>
        Public Shared Function InsertOrUpdateFormulaSupplier(Supplier As FormulaSupplier) As FormulaSupplier
            Return DataServicesFactory.GetVendorDataservice().InsertOrUpdateFormulaSupplier(Supplier)
        End Function
    End Class

End Namespace
