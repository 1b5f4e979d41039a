Namespace Tormevo.Model
    ''' <summary>
    ''' Immunization Contact record, as the view models read it.
    ''' </summary>
    Public Class ImmunizationContact
        Public Property ScannedDocuments As List(Of ScannedDocument)
        Public Property CommentThreadID As Integer?
        Public Property ImmunizationStatus As Lookup.ImmunizationStatus
        Public Property ctImmunizationStatusID As Integer
        Public Property Individual As Individual
        Public Property ContactStaffAppUser As AppUser
        Public Property ContactDate As Date
    End Class
End Namespace
