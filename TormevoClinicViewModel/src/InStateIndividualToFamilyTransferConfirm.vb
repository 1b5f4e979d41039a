''' <summary>
''' Popup that confirms moving a participant to another family.
''' </summary>
Public Class InStateIndividualToFamilyTransferConfirm
    Inherits ViewModelBase
End Class
