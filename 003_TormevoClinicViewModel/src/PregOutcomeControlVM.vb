''' <summary>
''' One outcome (infant or fetus) of a pregnancy on the pregnancy and postpartum control.
''' </summary>
Public Class PregOutcomeControlVM
    Inherits ViewModelBase
End Class
