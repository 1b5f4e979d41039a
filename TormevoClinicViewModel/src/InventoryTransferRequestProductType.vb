''' <summary>
''' ViewModel for product types.
''' </summary>
Public Class InventoryTransferRequestProductType
    Inherits ViewModelBase

    ''' <summary>
    ''' Both values are stored exactly as given. Neither is checked, so a null name is kept.
    ''' </summary>
    Public Sub New(ByVal Id As Integer, ByVal Name As String)
        Me.ID = Id
        Me.Name = Name
    End Sub

#Region " Properties "

    ''' <summary>
    ''' The name of the type.
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' The Id of the type.
    ''' </summary>
    Public Property ID As Integer

#End Region


End Class
