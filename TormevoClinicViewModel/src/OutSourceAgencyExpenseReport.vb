''' <summary>
''' outsource agency expense report
''' </summary>
Public Class OutSourceAgencyExpenseReport

#Region "Properties"

    ''' <summary>
    ''' Holds the list that was passed in or assigned, by reference, so the caller and this report
    ''' share one list object.
    ''' </summary>
    Dim m_ExpenseItems As List(Of OutsourcedAgencyExpenseSubmittal.ExpenseItem)
    Public Property ExpenseItems() As List(Of OutsourcedAgencyExpenseSubmittal.ExpenseItem)
        Get
            Return m_ExpenseItems
        End Get
        Set(ByVal value As List(Of OutsourcedAgencyExpenseSubmittal.ExpenseItem))
            m_ExpenseItems = value
        End Set
    End Property


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Leaves ExpenseItems as Nothing until the property is set.
    ''' </summary>
    Public Sub New()

    End Sub


    Public Sub New(ByVal ExpenseItems As List(Of OutsourcedAgencyExpenseSubmittal.ExpenseItem))

        ' The list is kept, not copied, so the caller's later changes to it appear here.
        m_ExpenseItems = ExpenseItems

    End Sub


#End Region

End Class
