' Supplies the texts for managing vendor portal user accounts: user-name validation errors, an
' empty-search notice, and the outcomes of adding a user, sending a notification and resetting a
' password. All are Shared ReadOnly literals with no placeholders, so none of them need
' String.Format.
Partial Public Class StringTable
    Partial Public Class VendorPortalAppUser
        Partial Public Class ValidationErrorMessages
            ''' <summary>
            ''' user already exists.
            ''' </summary>
            Public Shared ReadOnly Property ExistingUser As String
                Get
                    ' DuplicateUsername below states the same condition in other words. Both are
                    ' separate members, so a change to one does not carry over to the other.
                    Return "User Name already exists"
                End Get
            End Property
            ''' <summary>
            ''' UserName is required.
            ''' </summary>
            Public Shared ReadOnly Property UserName As String
                Get
                    Return "User name is a required field."
                End Get
            End Property
            ''' <summary>
            ''' Username is required
            ''' </summary>
            Public Shared ReadOnly Property GenerateUserName As String
                Get
                    ' Differs from UserName above by naming password generation as the action that
                    ' needs the user name.
                    Return "User name is a required field to generate password."
                End Get
            End Property

            ''' <summary>
            ''' Validates for duplicate username.
            ''' </summary>
            Public Shared ReadOnly Property DuplicateUsername As String
                Get
                    Return ("The username entered already exists.")
                End Get
            End Property

            ''' <summary>
            ''' No Criteria message
            ''' </summary>
            Public Shared ReadOnly Property NoCriteria As String
                Get
                    ' Pairs with NoMatchFound in InformationalMessages: this one covers a search
                    ' with no criteria, and that one a search that found nothing.
                    Return ("No search criteria have been entered.")
                End Get
            End Property

        End Class
        Partial Public Class InformationalMessages
            ''' <summary>
            ''' Add Vendor Portal User Success
            ''' </summary>
            Public Shared ReadOnly Property AddVendorPortalUserSuccess As String
                Get
                    Return "User was added successfully."
                End Get
            End Property
            ''' <summary>
            ''' Add vendor portal user fail
            ''' </summary>
            Public Shared ReadOnly Property AddVendorPortalUserFailure As String
                Get
                    ' The failure counterpart to AddVendorPortalUserSuccess. NotificationSent and
                    ' NotificationSentFailed below form the same kind of pair.
                    Return "Add user failed."
                End Get
            End Property

            ''' <summary>
            ''' Notification sent.
            ''' </summary>
            Public Shared ReadOnly Property NotificationSent As String
                Get
                    Return "User notification successfully sent."
                End Get
            End Property

            ''' <summary>
            ''' Notification Sent failed.
            ''' </summary>
            Public Shared ReadOnly Property NotificationSentFailed As String
                Get
                    Return "User notification was not sent successfully."
                End Get
            End Property

            ''' <summary>
            ''' No match found.
            ''' </summary>
            Public Shared ReadOnly Property NoMatchFound As String
                Get
                    Return "No match found."
                End Get
            End Property

            Public Shared ReadOnly Property PasswordReset As String
                Get
                    ' Worded as a notice and not a question, so it reads as the result of a reset
                    ' that has already happened.
                    Return "Vendor Portal User Password Reset."
                End Get
            End Property
        End Class
    End Class
End Class
