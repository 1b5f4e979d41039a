' Supplies the texts for the 798 report screen: a file-extension rule for uploads, and messages
' for saving, importing and generating the report, for a file that may be open, and for the lack
' of a recently closed month. Each member is a Shared ReadOnly property returning a literal under
' StringTable.Finance.Generate798Report.
Partial Public Class StringTable
    Partial Public Class Finance

        Public Class Generate798Report
            Public Class ValidationErrorMessages

                ''' <summary>
                ''' The text allows exactly two extensions, .xls and .xlsx, so a .csv file, for
                ''' example, falls under this message.
                ''' </summary>
                Public Shared ReadOnly Property FileFormat As String
                    Get
                        Return "File must have .xls or .xlsx extension"
                    End Get
                End Property
            End Class

            Public Class InformationalMessages
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "File(s) was saved successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveFiled As String
                    Get
                        Return "Save failed."
                    End Get
                End Property
                Public Shared ReadOnly Property ImportSuccess As String
                    Get
                        Return "File was imported successfully."
                    End Get
                End Property
                Public Shared ReadOnly Property ImportFailed As String
                    Get
                        Return "File import failed."
                    End Get
                End Property
                ''' <summary>
                ''' GenerateSuccess and GenerateFailed each end with a space that is part of the
                ''' returned value.
                ''' </summary>
                Public Shared ReadOnly Property GenerateSuccess As String
                    Get
                        Return "798-Report was generated successfully. "
                    End Get
                End Property
                Public Shared ReadOnly Property GenerateFailed As String
                    Get
                        Return "798-report generation failed. "
                    End Get
                End Property
                ''' <summary>
                ''' Worded as a possibility, since an open file with the same name is a likely cause
                ''' rather than a certain one.
                ''' </summary>
                Public Shared ReadOnly Property FileAlreadyOpen As String
                    Get
                        Return "The file with same name might be open.Please close the file and try again."
                    End Get
                End Property
                Public Shared ReadOnly Property NoClosedMonth As String
                    Get
                        Return "No recently closed month is available.Report cannot be generated."
                    End Get
                End Property

            End Class

        End Class
    End Class
End Class
