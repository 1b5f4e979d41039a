Namespace Tormevo.Model

    ''' <summary>
    ''' Family assessment contact record, as the view models read it.
    ''' </summary>
    Public Class FamilyAssessmentContact
        Inherits ModelBase

        Public Property ContactDate As Date
        Public Property ContactStaffAppUser As AppUser
        Public Property Family As Family

    End Class

End Namespace
