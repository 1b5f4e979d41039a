''' <summary>
''' Screen of one inventory survey of a vendor.
''' </summary>
Public Class VendorInventorySurvey
    Inherits ViewModelBase

    ''' <summary>Shows the inventory survey of that ID.</summary>
    Public Sub New(ByVal InventorySurveyID As Integer)
        Me.InventorySurveyID = InventorySurveyID
    End Sub

    Public Property InventorySurveyID As Integer

End Class
