Namespace Tormevo.Model

    ''' <summary>
    ''' An order of formula from the formula warehouse for a family: one per warehouse voucher (food
    ''' instrument), with one line per formula on the voucher.
    ''' </summary>
    Public Class FormulaOrder
        Inherits ModelBase

        Public Property FamilyID As Integer
        Public Property ClinicID As Integer?
        Public Property FoodInstrumentID As Integer
        Public Property FoodInstrument As FoodInstrument
        Public Property OrderDate As Date
        Public Property FormulaOrderDetails As New List(Of FormulaOrderDetail)

        Public Sub New()
        End Sub

        ''' <summary>The order of the voucher's formulas (its details, quantity for quantity) for the family, dated today.</summary>
        Public Sub New(FoodInstrument As FoodInstrument, FamilyID As Integer)
            Me.FamilyID = FamilyID
            Me.FoodInstrument = FoodInstrument
            If FoodInstrument IsNot Nothing Then
                FoodInstrumentID = FoodInstrument.ID
                ClinicID = FoodInstrument.ClinicID
                For Each detail In If(FoodInstrument.FoodInstrumentDetails, New List(Of FoodInstrumentDetail))
                    FormulaOrderDetails.Add(New FormulaOrderDetail With {.FoodSubcategoryID = detail.FoodSubcategoryID, .Quantity = detail.Quantity})
                Next
            End If
            OrderDate = TormevoDate.Today
        End Sub

        ''' <summary>Stores the order with its lines (new when its ID is 0).</summary>
        Public Sub Save()
            ID = DataServicesFactory.GetInventoryDataService().SaveFormulaOrder(Me)
        End Sub

    End Class

    ''' <summary>One formula of a formula order and the quantity ordered.</summary>
    Public Class FormulaOrderDetail
        Inherits ModelBase

        Public Property FoodSubcategoryID As Integer
        Public Property Quantity As Integer

    End Class

End Namespace
