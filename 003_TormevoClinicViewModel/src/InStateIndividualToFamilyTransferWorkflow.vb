''' <summary>
''' Moves a participant from one family to another family in the state, step by step.
''' </summary>
Public Class InStateIndividualToFamilyTransferWorkflow
    Inherits ViewModelBase
End Class
