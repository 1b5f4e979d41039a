Partial Public Class StringTable
    Partial Public Class UploadFilePopup

        ''' <summary>
        ''' Validation Error Messages specific to the file uploading popup
        ''' </summary>
        Partial Public Class ValidationErrorMessages

            ''' <summary>
            ''' Required field.
            ''' </summary>
            Public Shared ReadOnly Property RequiredField As String
                Get
                    ' Generic text with no field name. The same wording appears in
                    ' VendorAuthorization as a separate property.
                    Return ("This is a required field.")
                End Get
            End Property


            ''' <summary>
            ''' File to upload is in use by another process.
            ''' </summary>
            Public Shared ReadOnly Property FileInUseException As String
                Get
                    ' Tells the user to retry, since another process holding the file may release
                    ' it.
                    Return ("The file to be uploaded is in use by another process, please try again.")
                End Get
            End Property

        End Class

        Partial Public Class InformationalMessages
        End Class

    End Class
End Class
