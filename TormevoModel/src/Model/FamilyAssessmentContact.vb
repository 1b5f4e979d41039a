Namespace Tormevo.Model

    ''' <summary>
    ''' Family assessment contact record, as the view models read it.
    ''' </summary>
    Public Class FamilyAssessmentContact
        Inherits ModelBase

    End Class

End Namespace
