Namespace Tormevo.Model
    ''' <summary>
    ''' Risk Contact record, as the view models read it.
    ''' </summary>
    Public Class RiskContact
        Inherits ModelBase

        Public Property RiskContactDetails As List(Of RiskContactDetail)
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property Individual As Individual
        Public Property CreatedByAppUser As AppUser
        Public Property LastModifiedByAppUser As AppUser
    End Class
End Namespace
