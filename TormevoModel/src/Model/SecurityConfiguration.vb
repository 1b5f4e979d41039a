Namespace Tormevo.Model

    ''' <summary>
    ''' The security rules: failed attempts before lock-out and the wait after it, the idle time-out, and
    ''' what a password must hold.
    ''' </summary>
    Public Class SecurityConfiguration
        Inherits ModelBase

        Public Property MaximumFailedAttempts As Integer
        Public Property ReattemptWaitPeriodInMinutes As Integer
        Public Property TimeoutPeriodInMinutes As Integer
        Public Property PasswordExpiryInDays As Integer
        Public Property PasswordMinimumCharacters As Integer
        Public Property PasswordMaximumCharacters As Integer
        Public Property PasswordMinimumNumeric As Integer
        Public Property PasswordMinimumSpecial As Integer
        Public Property PasswordMinimumUppercase As Integer

    End Class

End Namespace
