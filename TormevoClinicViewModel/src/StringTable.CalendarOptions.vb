' Holds the three error texts for failing to load calendar context options, nested under
' StringTable.CalendarTaskContextOptions. Each one is a Shared ReadOnly property that returns a
' fixed literal, so callers read them without creating an instance.
Partial Public Class StringTable
    Partial Public Class CalendarTaskContextOptions

        Partial Public Class LoadCalendarContextOptionsErrorMessages

            ''' <summary>
            ''' Load Calendar Context Options Error
            ''' </summary>
            Public Shared ReadOnly Property CouldNotLoadLibrary As String
                Get
                    Return ("Could not load task library.")
                End Get
            End Property

            ''' <summary>
            ''' Load Calendar Context Options Error
            ''' </summary>
            Public Shared ReadOnly Property CoundNotExtractCalendarContextOptions As String
                Get
                    ' This text reports that the options could not be extracted. The next member
                    ' reports that options which were extracted could not then be loaded.
                    Return ("Could not extract indicated Calendar Context Options.")
                End Get
            End Property

            ''' <summary>
            ''' Load Calendar Context Options Error
            ''' </summary>
            Public Shared ReadOnly Property CouldNotUseCalendarContextOptions As String
                Get
                    Return ("Could not load indicated Calendar Context Options.")
                End Get
            End Property

        End Class

    End Class
End Class
