Namespace Tormevo.Model
    ''' <summary>
    ''' Social Contact record, as the view models read it.
    ''' </summary>
    Public Class SocialContact
    End Class
End Namespace
