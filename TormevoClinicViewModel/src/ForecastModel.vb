' Provides the texts for managing forecast models: a delete confirmation prompt, save and delete
' outcome messages, and validation for the model name, the number of years and the choice of model
' for the 798 report. Each member is a Shared ReadOnly property returning a literal under
' StringTable.Finance.ForecastModel.
Partial Public Class StringTable
    Partial Public Class Finance
        Public Class ForecastModel

            Public Class PromptMessages
                ''' <summary>
                ''' Worded as a yes/no question for a confirmation prompt before deleting.
                ''' </summary>
                Public Shared ReadOnly Property DeleteConfirmation As String
                    Get
                        Return "Do you want to delete this forecast model?"
                    End Get
                End Property
            End Class

            Public Class InformationMessages
                Public Shared ReadOnly Property DeleteFail As String
                    Get
                        Return "Delete forecast model failed."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveFail As String
                    Get
                        Return "Forecast model saved failed."
                    End Get
                End Property
                Public Shared ReadOnly Property SaveSuccess As String
                    Get
                        Return "Forecast model was saved successfully."
                    End Get
                End Property
            End Class

            Public Class ValidationMessages
                Public Shared ReadOnly Property ModelNameRequired As String
                    Get
                        Return "Forecast model name is required."
                    End Get
                End Property
                Public Shared ReadOnly Property InvalidNoofYears As String
                    Get
                        Return "Invalid number of years."
                    End Get
                End Property
                ''' <summary>
                ''' Model798Required and OnlyOne798ModelRequired together state one rule: exactly
                ''' one model must be chosen for the 798 report. Zero selections get the first text,
                ''' and two or more get the second.
                ''' </summary>
                Public Shared ReadOnly Property Model798Required As String
                    Get
                        Return "Please select at least One model for 798 report."
                    End Get
                End Property
                Public Shared ReadOnly Property OnlyOne798ModelRequired As String
                    Get
                        Return "There can be only one model selected for 798 report."
                    End Get
                End Property

            End Class


        End Class
    End Class
End Class
