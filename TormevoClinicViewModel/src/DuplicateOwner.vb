''' <summary>
''' Takes a snapshot of a Model.DuplicateOwner: the constructor copies its ID, names, phone and
''' vendor fields into settable properties once and keeps the source object in ModelDuplicateOwner,
''' so later edits on either side are not synchronized.
''' </summary>
Public Class DuplicateOwner
    Public Property ID As Integer
    Public Property FirstName As String
    Public Property LastName As String
    Public Property PhoneNumber As String
    Public Property VendorID As Integer
    Public Property VendorName As String
    Public Property ModelDuplicateOwner As Model.DuplicateOwner

    Public Sub New(DuplicateOwner As Model.DuplicateOwner)
        ModelDuplicateOwner = DuplicateOwner

        ID = DuplicateOwner.ID
        FirstName = DuplicateOwner.FirstName
        LastName = DuplicateOwner.LastName
        PhoneNumber = DuplicateOwner.PhoneNumber
        VendorID = DuplicateOwner.VendorID
        VendorName = DuplicateOwner.VendorName
    End Sub
End Class
