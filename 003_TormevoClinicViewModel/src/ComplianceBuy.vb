''' <summary>
''' Screen of one compliance buy (an undercover purchase at a vendor with a mock participant's
''' food instruments or EBT card).
''' </summary>
Public Class ComplianceBuy
    Inherits ViewModelBase

    ''' <summary>
    ''' Shows the compliance buy of that ID (a new one when Nothing); FromInvestigation tells
    ''' whether it was opened from the investigation it belongs to.
    ''' </summary>
    Public Sub New(ByVal ComplianceBuyID As Integer?, ByVal FromInvestigation As Boolean)
        Me.ComplianceBuyID = ComplianceBuyID
        Me.FromInvestigation = FromInvestigation
    End Sub

    ''' <summary>The compliance buy shown; Nothing for a new one.</summary>
    Public Property ComplianceBuyID As Integer?

    ''' <summary>True when opened from the investigation the compliance buy belongs to.</summary>
    Public Property FromInvestigation As Boolean

End Class
