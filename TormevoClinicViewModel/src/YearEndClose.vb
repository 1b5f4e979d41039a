Partial Public Class StringTable
    Partial Public Class Finance
        ''' <summary>
        ''' YearEndClose Messages
        ''' </summary>
        Public Class YearEndClose
            ''' <summary>
            ''' Information and error messages - primarily used as a confirmation on save.
            ''' </summary>
            Public Class InformationMessages
                ''' <summary>
                ''' This is a format string that takes the reopened year label as argument 0. Its
                ''' text matches MonthEndClose.MonthReopenSuccess but is a separate property.
                ''' </summary>
                Public Shared ReadOnly Property YearReopenSuccess As String
                    Get
                        Return "{0} was reopened successfully."
                    End Get
                End Property
            End Class
        End Class
    End Class
End Class
