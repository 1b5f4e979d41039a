Namespace Tormevo.Model
    ''' <summary>
    ''' An inventory audit of a vendor, one of the actions of an investigation, with the reports
    ''' generated for it.
    ''' </summary>
    Public Class InventoryAudit
        Inherits ModelBase

        Public Property InventoryAuditAssessment As Lookup.InventoryAuditAssessment
        Public Property CompletedDate As Date?
        Public Property CompletedByAppUserID As Integer?
        Public Property InventoryAuditReports As List(Of InventoryAuditReport)
        Public Property CommentThreadID As Integer
        Public Property InvestigationID As Integer
        ''' <summary>Dates of the first and second visits; empty until that visit is recorded.</summary>
        Public Property Date1 As Date?
        Public Property Date2 As Date?

        Public Shared Function GetInventoryAudit(InventoryAuditID As Integer) As InventoryAudit
            Return DataServicesFactory.GetInventoryDataService().GetInventoryAudit(InventoryAuditID)
        End Function

        ''' <summary>Adds the audit, or updates it when it has an ID.</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveInventoryAudit(Me)
        End Sub

        ''' <summary>The comments of the audit's comment thread.</summary>
        Public Function GetComments() As List(Of Comment)
            Return DataServicesFactory.GetVendorDataService().GetComments(CommentThreadID)
        End Function

        ''' <summary>The vendor violations assessed by the audit.</summary>
        Public Function GetAssessedVendorViolations() As List(Of VendorViolation)
            Return DataServicesFactory.GetVendorDataService().GetAssessedVendorViolations(ID)
        End Function

        ''' <summary>The audited lines: a UPC, or a food subcategory (a broadband one stands for its whole food category).</summary>
        Public Property InventoryAuditDetails As List(Of InventoryAuditDetail)
        ''' <summary>The documents scanned for the audit.</summary>
        Public Property ScannedDocuments As List(Of ScannedDocument)
        ''' <summary>The audit's status (an InventoryAuditStatus lookup ID).</summary>
        Public Property InventoryAuditStatusID As Integer?
        ''' <summary>Where the audited prices come from (an InventoryAuditDataSources lookup ID).</summary>
        Public Property InventoryAuditDataSourceID As Integer?
        ''' <summary>The price factor level used (an InventoryAuditPriceFactorLevels lookup ID).</summary>
        Public Property InventoryAuditPriceFactorLevelID As Integer?

        ''' <summary>True when none of the rows is for that UPC.</summary>
        Public Shared Function CanAddUpcByID(UpcID As Integer, Rows As IEnumerable(Of InventoryAuditDetail)) As Boolean
            Return Rows Is Nothing OrElse Not Rows.Any(Function(r) r.UPCID = UpcID)
        End Function

        ''' <summary>True when none of the subcategory rows (rows without a UPC) is for that subcategory, nor for a broadband subcategory of its food category.</summary>
        Public Shared Function CanAddFoodSubCategoryByID(FoodCategoryID As Integer, FoodSubCategoryID As Integer, Rows As IEnumerable(Of InventoryAuditDetail)) As Boolean
            If Rows Is Nothing Then Return True
            Return Not Rows.Any(Function(r) r.UPCID = 0 AndAlso (r.FoodSubCategoryID = FoodSubCategoryID OrElse
                                                                  (r.FoodSubcategory IsNot Nothing AndAlso r.FoodSubcategory.IsBroadband AndAlso r.FoodSubcategory.FoodCategoryID = FoodCategoryID)))
        End Function

        ''' <summary>True when none of the subcategory rows (rows without a UPC) is in that food category.</summary>
        Public Shared Function CanAddFoodCategoryByID(FoodCategoryID As Integer, Rows As IEnumerable(Of InventoryAuditDetail)) As Boolean
            If Rows Is Nothing Then Return True
            Return Not Rows.Any(Function(r) r.UPCID = 0 AndAlso r.FoodSubcategory IsNot Nothing AndAlso r.FoodSubcategory.FoodCategoryID = FoodCategoryID)
        End Function
    End Class
End Namespace
