Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Vendor Ownership Type lookup value, as the view models read it.
    ''' </summary>
    Public Class VendorOwnershipType
        Inherits LookupBase
        ''' <summary>Corporate ownership: the vendor belongs to a corporate parent.</summary>
        Public Property IsCorporate As Boolean
        ''' <summary>The owners' shares must add up to the whole ownership.</summary>
        Public Property RequireTotalOwnership As Boolean
    End Class
End Namespace
