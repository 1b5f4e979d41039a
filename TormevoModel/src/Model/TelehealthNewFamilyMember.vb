Namespace Tormevo.Model
    ''' <summary>
    ''' Telehealth New Family Member record, as the view models read it.
    ''' </summary>
    Public Class TelehealthNewFamilyMember
    End Class
End Namespace
