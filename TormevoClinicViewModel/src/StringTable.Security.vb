Partial Public Class StringTable
    Partial Public Class Security
        Partial Public Class UserTypeSecurityConfiguration
            ''' <summary>
            ''' UserType - Maximum Characters In Password Security Config Invalid message
            ''' </summary>
            Public Shared ReadOnly Property MaximumCharactersInValid As String
                Get
                    ' Shown when the configured maximum is below the sum of the required
                    ' uppercase, numeric and special counts, because no password could meet both
                    ' limits. Example: 2 uppercase, 2 numeric and 1 special need a maximum of at
                    ' least 5.
                    Return ("Maximum Number of Characters should be greater than or equal to Total number of Uppercase, Numeric and Special characters.")
                End Get
            End Property
            ''' <summary>
            ''' UserType - Maximum Characters In Password Security Config against 30 from DB
            ''' </summary>
            Public Shared ReadOnly Property MaximumCharactersExceedsThirty As String
                Get
                    ' The cap checked against is 30, so a maximum of exactly 30 is accepted.
                    Return ("Maximum Number of Characters should not exceed 30.")
                End Get
            End Property
        End Class

        Partial Public Class PasswordMessages
            ''' <summary>
            ''' Message to show on the form header before a user recovers their password.
            ''' </summary>
            Public Shared ReadOnly Property PasswordRetrievalTitle As String
                Get
                    Return ("Retrieve Your Password")
                End Get
            End Property
            ''' <summary>
            ''' Message to show the user there app can not render the change password
            ''' page and asks user to call their help desk for further assistance or
            ''' manually change their password from within the application after
            ''' they have logged in.
            ''' </summary>
            Public Shared ReadOnly Property ManualPasswordRetrievalMessage As String
                Get
                    Return ("Please contact Helpdesk to reset / retrieve your Password.")
                End Get
            End Property
            ''' <summary>
            ''' Message to show that the application can provide the user with an Url 
            ''' for changing their password.
            ''' </summary>
            Public Shared ReadOnly Property PasswordRetrievalUrlMessage As String
                Get
                    Return ("Please click the Url below to reset / retrieve your password.")
                End Get
            End Property
            ''' <summary>
            ''' Message to show the user there app can not render the change password
            ''' page and asks user to call their help desk for further assistance or
            ''' manually change their password from within the application after
            ''' they have logged in.
            ''' </summary>
            Public Shared ReadOnly Property ManualPasswordChangeMessage As String
                Get
                    Return ("Please contact Helpdesk to change your Password.")
                End Get
            End Property
            ''' <summary>
            ''' Message to show that the application can provide the user with an Url 
            ''' for changing their password.
            ''' </summary>
            Public Shared ReadOnly Property PasswordChangeUrlMessage As String
                Get
                    Return ("Please click the Url below to change your password.")
                End Get
            End Property

            ''' <summary>
            ''' Prompt text for verifying a security question; it takes no placeholder.
            ''' </summary>
            Public Shared ReadOnly Property VerifySequrityQuestion As String
                Get
                    Return "Verify Security Question."
                End Get
            End Property
        End Class
        Partial Public Class Resources
            ''' <summary>
            ''' This message should let the user know the criteria for creating a password
            ''' do not abbreviate the right-hand value tokens: "PasswordMinimumCharacters", 
            ''' "PasswordMaximumCharacters", "PasswordMinimumUppercase", 
            ''' "PasswordMinimumSymbols", or "PasswordMinimumNumeric".
            ''' </summary>
            Public Shared ReadOnly Property PasswordRules As String
                Get
                    ' VB has no backslash escapes, so each "\n" stays a literal backslash and n.
                    ' Whatever displays this text must turn them into line breaks. The bracketed
                    ' tokens are replaced by name, and the special-character token here is
                    ' [PasswordMinimumSpecial]. Some tokens are split across the & joins, but the
                    ' joined text keeps each one whole; keep it that way when editing.
                    Dim returnValue As String = "Password should comply with the following rules. \n " & _
                        " Password should have \n    1) Minimum [PasswordMinimumCharacters] characters " & _
                        "but not exceeding [PasswordMaximumCharacters] characters.\n    2) At least [" & _
                        "PasswordMinimumUppercase] uppercase.\n    3) At least [PasswordMinimumSpecial" & _
                        "] special characters.\n    4) At least [PasswordMinimumNumeric] numeric characters."
                    Return (returnValue)
                End Get
            End Property

            ''' <summary>
            ''' Represents the image to display for new users
            ''' </summary>
            Public Shared ReadOnly Property ApplicantImageResource As String
                Get
                    ' WPF pack URI in the "/Assembly;component/path" form. Renaming that assembly
                    ' or moving the image breaks the lookup.
                    Return "/Tormevo.Clinic.View;component/resources/images/applicant.png"
                End Get
            End Property
        End Class

        Partial Public Class SystemConfiguration
            ''' <summary> Value between zero and 60 in minutes. </summary>
            Public Shared ReadOnly Property SecurityPermissionsGracePeriodMinutes As String
                Get
                    ' This wording excludes both bounds, so 0 and 60 are both rejected.
                    Return "Security permissions grace period should be greater than zero and less than 60."
                End Get
            End Property
        End Class

    End Class
End Class
