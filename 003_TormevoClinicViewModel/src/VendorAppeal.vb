''' <summary>
''' Screen of a vendor's appeal of a sanction or a disqualification.
''' </summary>
Public Class VendorAppeal
    Inherits ViewModelBase

    ''' <summary>Shows the appeal of that ID; IsNewAppeal starts a new one instead.</summary>
    Public Sub New(ByVal VendorAppealID As Integer, ByVal IsNewAppeal As Boolean)
        Me.VendorAppealID = VendorAppealID
        Me.IsNewAppeal = IsNewAppeal
    End Sub

    Public Property VendorAppealID As Integer
    Public Property IsNewAppeal As Boolean

End Class
