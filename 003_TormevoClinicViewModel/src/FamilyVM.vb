''' <summary>
''' A family's basic information (languages and the like) as edited on the family screens.
''' </summary>
Public Class FamilyVM
    Inherits ViewModelBase
End Class
