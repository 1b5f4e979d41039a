' Provides the fixed texts shown around signature-pad capture. The errors cover a pad that failed
' to start, a pad that was never started, an empty file name and a failed save, and there is one
' success notice that takes a single argument.
Partial Public Class StringTable
    Partial Public Class Signature
        Partial Public Class ErrorMessages
            ''' <summary>
            ''' If Signature Pad software is not installed then show user this error msg.
            ''' </summary>
            Public Shared ReadOnly Property ControlInitializationError As String
                Get
                    ' The two vbCrLf pairs put a blank line between the failure sentence and the
                    ' installation hint when the text is shown in a multi-line message box.
                    Return "Signature Pad could not be initialized." + vbCrLf + vbCrLf +
                        "Please make sure that the Signature Pad software is correctly installed on your machine."
                End Get
            End Property

            Public Shared ReadOnly Property ControlNotInitializedError As String
                Get
                    Return "Signature Pad is not initialized."
                End Get
            End Property

            ''' <summary>
            ''' Message In Case FileName is Empty
            ''' </summary>
            Public Shared ReadOnly Property EmptyFileNameError As String
                Get
                    Return "Filename is Empty."
                End Get
            End Property

            Public Shared ReadOnly Property SignatureNotSaved As String
                Get
                    Return "Signature failed to save. Please restart the application and try to capture the signature again."
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Message showed after signature saved
        ''' </summary>
        Partial Public Class InformationMessages

            Public Shared ReadOnly Property SignatureSaved As String
                Get
                    ' {0} is a composite-format placeholder, so String.Format(SignatureSaved,
                    ' "Applicant") gives "Signature successfully captured for Applicant". Calling
                    ' String.Format with no argument throws a FormatException, and showing the raw
                    ' text shows the braces.
                    Return "Signature successfully captured for {0}"
                End Get
            End Property
        End Class

    End Class
End Class
