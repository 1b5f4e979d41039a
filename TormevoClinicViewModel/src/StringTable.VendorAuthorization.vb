' Supplies the vendor-authorization texts: validation errors for the stamp number and finish date,
' a save confirmation for each authorization step, readiness and geographic-area results, and one
' prompt. Every member is a Shared ReadOnly property returning a literal, so reading it has no
' side effects and no required order. Only GeographicAreaPass takes a format argument, and the
' rest contain no braces and can be shown directly.
Partial Public Class StringTable
    Partial Public Class VendorAuthorization
        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' Required
            ''' </summary>
            Public Shared ReadOnly Property RequiredField As String
                Get
                    ' Has the same text as UploadFilePopup.ValidationErrorMessages.RequiredField.
                    ' The two are separate members, so changing one leaves the other as it is.
                    Return "This is a required field."
                End Get
            End Property

            ''' <summary>
            ''' Authid already exists.
            ''' </summary>
            Public Shared ReadOnly Property WICIDExist As String
                Get
                    ' The duplicate-value error for the stamp number. WICIDRequired covers an
                    ' empty value and WICIDLength a value of the wrong size.
                    Return ("WIC Stamp Number already exists.")
                End Get
            End Property

            ''' <summary>
            ''' WIC ID is required.
            ''' </summary>
            Public Shared ReadOnly Property WICIDRequired As String
                Get
                    Return ("WIC Stamp Number is required.")
                End Get
            End Property

            ''' <summary>
            ''' Finish Date is invalid.
            ''' </summary>
            Public Shared ReadOnly Property FinishDateInvalid As String
                Get
                    ' Separate from FinishDateInFuture below, which reports a date later than
                    ' today, so an invalid entry and a future date produce different texts.
                    Return ("Please enter a valid Finish Date.")
                End Get
            End Property

            ''' <summary>
            ''' Finish Date is in the future.
            ''' </summary>
            Public Shared ReadOnly Property FinishDateInFuture As String
                Get
                    Return ("Finish Date cannot be in the future.")
                End Get
            End Property

            ''' <summary>
            ''' WIC ID length is required.
            ''' </summary>
            Public Shared ReadOnly Property WICIDLength As String
                Get
                    ' The stated range is 4 to 5 characters, so a 3-character "123" and a
                    ' 6-character "123456" both get this text.
                    Return ("WIC Stamp Number length must be between 4 and 5.")
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages

            ''' <summary>
            ''' Each authorization step has its own confirmation, from CustomStepSuccess through
            ''' SignedAgreementSuccess, while SaveSuccess below reports the authorization as a
            ''' whole.
            ''' </summary>
            Public Shared ReadOnly Property CustomStepSuccess As String
                Get
                    Return "Custom Step was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property AuthorizationPacketSuccess As String
                Get
                    Return "Authorization Packet was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property FiftyPercentAnalysisSuccess As String
                Get
                    Return "50% Analysis was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property InfantFormulaSupplierVerifiedSuccess As String
                Get
                    Return "Infant Formula Supplier was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property TrainingCompletedSuccess As String
                Get
                    Return "Training Completed was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property ScheduleTrainingSuccess As String
                Get
                    Return "Schedule Training was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property PeerGroupAssignmentSuccess As String
                Get
                    Return "Peer Group Assignment was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property IssueStampSuccess As String
                Get
                    Return "Issue Stamp was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SignedAgreementSuccess As String
                Get
                    Return "Signed Agreement was saved successfully."
                End Get
            End Property

            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Vendor authorization was saved successfully."
                End Get
            End Property

            ''' <summary>
            ''' Save Fail
            ''' </summary>
            Public Shared ReadOnly Property SaveFail As String
                Get
                    ' The failure counterpart to SaveSuccess above, and like it, it takes no
                    ' argument.
                    Return "Error occurred attempting to save Vendor authorization."
                End Get
            End Property

            Public Shared ReadOnly Property AllChecked As String
                Get
                    ' The two spaces after "checked." are part of the literal and appear as
                    ' written in the shown message.
                    Return "All items checked.  Vendor is ready for authorization."
                End Get
            End Property

            Public Shared ReadOnly Property GeographicAreaPass As String
                Get
                    ' {0} must be filled with String.Format, so String.Format(GeographicAreaPass,
                    ' "North") gives "Vendor is in Geographic Area: North".
                    Return "Vendor is in Geographic Area: {0}"
                End Get
            End Property

            Public Shared ReadOnly Property GeographicAreaFail As String
                Get
                    ' Worded as a yes/no question, so it fits a confirmation prompt, unlike
                    ' GeographicAreaPass, which is a plain notice.
                    Return "Vendor does not fit into a defined Geographic Area. Setup an Area now?"
                End Get
            End Property

        End Class

        Partial Public Class PromptMessages
            ''' <summary>
            ''' Please Note: Vendor Inventory Survey is not yet implemented. Checking off item for testing purposes.
            ''' </summary>
            Public Shared ReadOnly Property InventorySurveyInformation As String
                Get
                    Return "Vendor Inventory Survey not yet implemented. Checking off item for testing purposes."
                End Get
            End Property

        End Class
    End Class
End Class
