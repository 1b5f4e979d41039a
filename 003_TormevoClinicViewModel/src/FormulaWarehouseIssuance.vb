''' <summary>
''' Issuance of formula from the formula warehouse, as part of the formula wizard.
''' </summary>
Public Class FormulaWarehouseIssuance
    Inherits ViewModelBase

    Public Event OnFormulaIssuedQuantityChanged()

    ''' <summary>One formula the warehouse can send, with the quantity asked for each month.</summary>
    Public Class WarehouseFormulaSelectionHelper : Inherits ViewModelBase
        Public Property FoodSubcategory As Model.FoodSubcategory
        Public Property MonthlyFormulaSelections As New List(Of WarehouseFormulaSelectionByMonthHelper)
    End Class

    ''' <summary>The cans of one formula asked of the warehouse for one month.</summary>
    Public Class WarehouseFormulaSelectionByMonthHelper : Inherits ViewModelBase
        Private m_Requested As Integer

        Public Property Requested As Integer
            Get
                Return m_Requested
            End Get
            Set(value As Integer)
                m_Requested = value
                RaisePropertyChanged("Requested")
                RaisePropertyChanged("RequestedQuantityDisplayValue")
            End Set
        End Property

        ''' <summary>Requested as the user types it; text that is not a whole number counts as 0.</summary>
        Public Property RequestedQuantityDisplayValue As String
            Get
                Return m_Requested.ToString()
            End Get
            Set(value As String)
                Dim parsed As Integer
                Requested = If(Integer.TryParse(value, parsed), parsed, 0)
            End Set
        End Property
    End Class

    Public Property Formulas As New List(Of WarehouseFormulaSelectionHelper)
End Class
