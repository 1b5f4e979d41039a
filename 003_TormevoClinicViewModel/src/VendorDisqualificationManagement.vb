''' <summary>
''' Screen that manages a vendor's disqualifications: starting a new one (possibly from the
''' investigation that led to it) or showing an existing one.
''' </summary>
Public Class VendorDisqualificationManagement
    Inherits ViewModelBase

    ''' <summary>
    ''' The disqualifications of that vendor; IsNewDisqualification starts a new one, from the
    ''' investigation of that ID when one is given.
    ''' </summary>
    Public Sub New(ByVal VendorID As Integer, ByVal IsNewDisqualification As Boolean, Optional ByVal InvestigationID As Integer? = Nothing)
        Me.VendorID = VendorID
        Me.IsNewDisqualification = IsNewDisqualification
        Me.InvestigationID = InvestigationID
    End Sub

    ''' <summary>Shows the disqualification of that ID (a vendor event of the disqualified status change).</summary>
    Public Sub New(ByVal VendorDisqualificationID As Integer)
        Me.VendorDisqualificationID = VendorDisqualificationID
    End Sub

    Public Property VendorID As Integer
    Public Property IsNewDisqualification As Boolean
    Public Property InvestigationID As Integer?
    Public Property VendorDisqualificationID As Integer?

End Class
