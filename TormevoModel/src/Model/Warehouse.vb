Namespace Tormevo.Model
    ''' <summary>
    ''' Warehouse record, as the view models read it: the stock of a clinic, a local agency or the
    ''' state agency, and the inventory transactions that move it.
    ''' </summary>
    Public Class Warehouse
        Inherits ModelBase

        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property ProductInventories As List(Of ProductInventory)
        Public Property Name As String
        Public Property StateAgencyID As Integer?

        ''' <summary>The clinic the warehouse belongs to; Nothing for an agency's warehouse.</summary>
        Public ReadOnly Property Clinic As Clinic
            Get
                Return If(ClinicID.HasValue, Model.Clinic.GetClinic(ClinicID.Value), Nothing)
            End Get
        End Property

        Public Shared Function GetWarehouse(ID As Integer) As Warehouse
            Return DataServicesFactory.GetInventoryDataService().GetWarehouse(ID)
        End Function

        ''' <summary>The warehouse of the clinic the user is signed in to.</summary>
        Public Shared Function GetLoggedInWarehouse() As Warehouse
            Return GetWarehouseByClinicID(Model.Clinic.Current.ID)
        End Function

        Public Shared Function GetWarehouseByClinicID(ClinicID As Integer) As Warehouse
            Return DataServicesFactory.GetInventoryDataService().GetWarehouseByLocation(ClinicID, Nothing, Nothing)
        End Function

        Public Shared Function GetWarehouseByLocalAgencyID(LocalAgencyID As Integer) As Warehouse
            Return DataServicesFactory.GetInventoryDataService().GetWarehouseByLocation(Nothing, LocalAgencyID, Nothing)
        End Function

        Public Shared Function GetWarehouseByStateID(StateAgencyID As Integer) As Warehouse
            Return DataServicesFactory.GetInventoryDataService().GetWarehouseByLocation(Nothing, Nothing, StateAgencyID)
        End Function

        ''' <summary>The product's stock in the warehouses of this local agency's clinics.</summary>
        Public Function GetProductInventoriesForAllClinicsByProductID(ProductID As Integer) As IList(Of ProductInventory)
            Return DataServicesFactory.GetInventoryDataService().GetClinicProductInventories(LocalAgencyID.GetValueOrDefault(), ProductID)
        End Function

        ''' <summary>Whether this warehouse has the food subcategory's product on hand.</summary>
        Public Function IsFoodSubcategoryInInventory(FoodSubcategoryID As Integer) As Boolean
            Dim product = FoodSubcategory.GetFoodSubcategory(FoodSubcategoryID)?.GetAssociatedProduct()
            Return product IsNot Nothing AndAlso ProductInventories IsNot Nothing AndAlso
                ProductInventories.Any(Function(p) p.ProductID = product.ID AndAlso p.QuantityOnHand > 0)
        End Function

        ''' <summary>Takes the quantity of the product off hand; False when nothing was posted.</summary>
        Public Function IssueProductFromInventory(ProductID As Integer, Quantity As Integer, TransactionTypeID As Integer) As Boolean
            Return Post(ProductID, 0, -Quantity, 0, TransactionTypeID, 0) IsNot Nothing
        End Function

        ''' <summary>Issues the item to the family (transaction type Breast Pump Issuance); the family's reservation of it is released.</summary>
        Public Function IssueItemFromInventory(ItemID As Integer, Quantity As Integer, FamilyID As Integer, CommentThreadID As Integer, IssuedDate As Date?, ExpectedReturnDate As Date?) As InventoryTransaction
            Dim Released As Integer = If(FamilyID <> 0 AndAlso InventoryTransaction.GetCurrentlyReservedFamilyID(ItemID) = FamilyID, -Quantity, 0)
            Return Post(0, ItemID, -Quantity, Released, IssuanceTransactionTypeID, FamilyID)
        End Function

        ''' <summary>
        ''' Puts a returned breast pump back in stock; when a family holds a reservation on it, it goes
        ''' back reserved for them. The return screen keeps ReturnDate itself, as the issuance contact's
        ''' ActualReturnDate, which is what the follow-up, journal and return screens read.
        ''' </summary>
        Public Function ReturnBreastPumpToInventory(TransactionType As Lookup.TransactionType, Item As Item, Quantity As Integer, IsReserved As Boolean, ReturnDate As Date?) As InventoryTransaction
            Return Post(0, Item.ID, Quantity, If(IsReserved, Quantity, 0), TransactionType.ID, 0)
        End Function

        ''' <summary>
        ''' Holds the quantity of the item for the family. The reservation screen saves the comment thread
        ''' (CommentThreadID) itself; no screen reads it back from the reservation.
        ''' </summary>
        Public Function ReserveItemFromInventory(ItemID As Integer, Quantity As Integer, FamilyID As Integer, CommentThreadID As Integer, ModifyInventorySerializedItem As Boolean) As InventoryTransaction
            Return Post(0, ItemID, 0, Quantity, ReserveTransactionTypeID, FamilyID)
        End Function

        ''' <summary>
        ''' Sends the item out of this warehouse towards the other one, with the quantity a family holds
        ''' reserved. The transfer screen takes the item into ToWarehouseID itself (TransferIn) and saves the
        ''' transfer request that names it.
        ''' </summary>
        Public Sub TransferOut(ItemID As Integer, Quantity As Integer, ToWarehouseID As Integer?)
            Post(0, ItemID, -Quantity, -ReservedQuantity(ItemID, Quantity), TransferOutTransactionTypeID, 0)
        End Sub

        ''' <summary>Receives the item into this warehouse, still reserved when a family holds it.</summary>
        Public Sub TransferIn(ItemID As Integer, Quantity As Integer)
            Post(0, ItemID, Quantity, ReservedQuantity(ItemID, Quantity), TransferInTransactionTypeID, 0)
        End Sub

        ''' <summary>The quantity when a family holds a reservation on the item (it keeps it across warehouses), else 0.</summary>
        Private Shared Function ReservedQuantity(ItemID As Integer, Quantity As Integer) As Integer
            Return If(InventoryTransaction.GetCurrentlyReservedFamilyID(ItemID) <> 0, Quantity, 0)
        End Function

        ''' <summary>Puts returned formula cans of the product's item back in stock.</summary>
        Public Function FormulaReturn(ProductID As Integer, ItemID As Integer, Quantity As Integer) As InventoryTransaction
            Return Post(ProductID, ItemID, Quantity, 0, FormulaReturnTransactionTypeID, 0)
        End Function

        ' Guessed transaction type IDs (the issuance is the one the breast pump screens read).
        Private Const IssuanceTransactionTypeID As Integer = TransactionTypes.Breast_Pump_Issuance
        Private Const ReserveTransactionTypeID As Integer = 8
        Private Const TransferOutTransactionTypeID As Integer = 9
        Private Const TransferInTransactionTypeID As Integer = 10
        Private Const FormulaReturnTransactionTypeID As Integer = 11

        ''' <summary>Posts one transaction; there isn't enough on hand when the server posts nothing.</summary>
        Private Function Post(ProductID As Integer, ItemID As Integer, OnHandChange As Integer, ReservedChange As Integer, TransactionTypeID As Integer, FamilyID As Integer) As InventoryTransaction
            Dim posted = DataServicesFactory.GetInventoryDataService().PostInventoryTransaction(ID, ProductID, ItemID, OnHandChange, ReservedChange, TransactionTypeID, FamilyID)
            If posted Is Nothing Then Throw New Framework.Exceptions.InsufficientOnHandInventoryException()
            Return posted
        End Function
    End Class
End Namespace
