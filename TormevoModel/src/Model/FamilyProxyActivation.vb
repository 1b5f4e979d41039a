Namespace Tormevo.Model

    ''' <summary>
    ''' Family proxy activation record, as the view models read it.
    ''' </summary>
    Public Class FamilyProxyActivation
        Inherits ModelBase

        Public Property ActiveDate As Date?
        Public Property FamilyID As Integer
        Public Property InactiveDate As Date?
        Public Property IsActive As Boolean
        Public Property IsProxy1 As Boolean
        Public Property Proxy As Proxy
        Public Property ReasonInactivated As Lookup.ReasonInactivated

    End Class

End Namespace
