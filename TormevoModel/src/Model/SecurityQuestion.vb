Namespace Tormevo.Model
    ''' <summary>
    ''' Security Question record, as the view models read it.
    ''' </summary>
    Public Class SecurityQuestion
        Inherits ModelBase

        Public Property Question As String

        ''' <summary>The kind of user (AppUser.AppUserType) the question is offered to.</summary>
        Public Property AppUserTypeID As Integer
    End Class
End Namespace
