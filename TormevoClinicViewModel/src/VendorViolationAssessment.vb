''' <summary>
''' Screen that assesses the violations found by a triggering event (compliance buy, monitoring
''' visit, inventory audit). It takes over the violations being assessed that VendorShell holds
''' and clears VendorShell's copy.
''' </summary>
Public Class VendorViolationAssessment
    Inherits ViewModelBase

    ''' <summary>Assesses VendorShell's violations; IsFromViolationChoices tells it was opened from the violation choices.</summary>
    Public Sub New(ByVal IsFromViolationChoices As Boolean)
        Me.IsFromViolationChoices = IsFromViolationChoices
        Me.AssessingViolations = VendorShell.AssessingViolations
        VendorShell.AssessingViolations = Nothing
    End Sub

    Public Property IsFromViolationChoices As Boolean
    Public Property AssessingViolations As AssessingViolations

End Class
