' Supplies the outcome texts for generating SF-425 reports and their SF-425A attachment, plus a
' prompt for a valid file name, as Shared ReadOnly properties returning literals.
Partial Public Class StringTable
    Partial Public Class Finance
        Public Class SF425Report

            Public Class InformationalMessages
                Public Shared ReadOnly Property GenerateSuccess As String
                    Get
                        Return "Report(s) generated successfully. "
                    End Get
                End Property
                Public Shared ReadOnly Property GenerateFailed As String
                    Get
                        Return "SF-425 Report generation failed. "
                    End Get
                End Property
                ''' <summary>
                ''' Kept separate from GenerateFailed, so a failure of the attachment report can be
                ''' told apart from a failure of the main report.
                ''' </summary>
                Public Shared ReadOnly Property AttachmntGenerateFailed As String
                    Get
                        Return "SF-425A Report generation failed. "
                    End Get
                End Property
                Public Shared ReadOnly Property ValidFile As String
                    Get
                        Return "Please enter a valid file name."
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
