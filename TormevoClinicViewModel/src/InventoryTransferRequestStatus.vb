''' <summary>
''' ViewModel for an inventory transfer request status object.
''' </summary>
Public Class InventoryTransferRequestStatus
    Inherits ViewModelBase

    ''' <summary>
    ''' Both values are stored exactly as given. Neither is checked, so a null or empty name is
    ''' kept.
    ''' </summary>
    Public Sub New(ByVal Id As Integer, ByVal Name As String)
        Me.ID = Id
        Me.Name = Name
    End Sub

#Region " Properties "

    ''' <summary>
    ''' The name of the status.
    ''' </summary>
    Public Property Name As String
    ''' <summary>
    ''' The Id of the status.
    ''' </summary>
    Public Property ID As Integer

#End Region


End Class
