''' <summary>
''' The social contacts of an application, as shown in the family eco-social summary.
''' </summary>
Public Class SocialContactHistoryVM
    Inherits ViewModelBase
End Class
