''' <summary>
''' The breastfeeding questions of a breastfeeding contact for a woman or a child.
''' </summary>
Public Class BreastFeedingContactControlVM
    Inherits ViewModelBase
End Class
