Namespace Tormevo.Model
    ''' <summary>
    ''' Social Contact record, as the view models read it.
    ''' </summary>
    <KnownType(GetType(WomanSocialContact))>
    <KnownType(GetType(ChildSocialContact))>
    Public Class SocialContact
        Inherits ModelBase
    End Class
End Namespace
