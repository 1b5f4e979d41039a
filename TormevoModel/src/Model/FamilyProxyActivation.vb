Namespace Tormevo.Model

    ''' <summary>
    ''' Family proxy activation record, as the view models read it.
    ''' </summary>
    Public Class FamilyProxyActivation
        Inherits ModelBase

        Public Sub New()
        End Sub

        ''' <summary>A new activation of the proxy in slot 1 or 2 of the family (Nothing while unknown).</summary>
        Public Sub New(Family As Family, Proxy As Proxy, IsProxy1 As Boolean)
            If Family IsNot Nothing Then Me.FamilyID = Family.ID
            Me.Proxy = Proxy
            Me.IsProxy1 = IsProxy1
        End Sub

        ''' <summary>The inactive date the record had before the proxy was replaced or reactivated.</summary>
        Public Property UpdatedInactiveDate As Date?

        ''' <summary>Inserts the activation; its new ID, 0 when it was not stored.</summary>
        Public Function AddFamilyProxyActivation() As Integer
            Return DataServicesFactory.GetFamilyDataService().SaveFamilyProxyActivation(Me)
        End Function

        ''' <summary>Stores the changes of an inserted activation.</summary>
        Public Function UpdateFamilyProxyActivation() As Boolean
            Return DataServicesFactory.GetFamilyDataService().SaveFamilyProxyActivation(Me) <> 0
        End Function

        ''' <summary>Stores only the inactive date of the inserted activation.</summary>
        Public Function UpdateInactiveDate() As Boolean
            Return DataServicesFactory.GetFamilyDataService().UpdateFamilyProxyActivationInactiveDate(ID, InactiveDate)
        End Function

        Public Property ActiveDate As Date?
        Public Property FamilyID As Integer
        Public Property InactiveDate As Date?
        Public Property IsActive As Boolean
        Public Property IsProxy1 As Boolean
        Public Property Proxy As Proxy
        Public Property ReasonInactivated As Lookup.ReasonInactivated

    End Class

End Namespace
