''' <summary>
''' The food issuance of one family group (a parent or guardian and the members issued with them) on the prepare food instruments screen.
''' </summary>
Public Class FamilyAggregationHelper
    Inherits ViewModelBase

    Public Event OnFamilyAggregationUpdate(ByVal KeepWizard As Boolean)
End Class
