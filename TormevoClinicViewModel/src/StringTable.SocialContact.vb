' Supplies the selection prompts for the physical activity, TV/video viewing and day care fields,
' plus a save confirmation. Each is a parameterless literal returned by a Shared ReadOnly getter.
Partial Public Class StringTable
    Partial Public Class SocialContact

        Public Shared ReadOnly Property PhysicalActivity As String
            Get
                Return "Please select a Physical Activity."
            End Get
        End Property

        Public Shared ReadOnly Property TVVideoViewing As String
            Get
                Return "Please select a TV Video Viewing."
            End Get
        End Property

        Public Shared ReadOnly Property ParticipantDayCare As String
            Get
                Return "Please select Participant Day care status."
            End Get
        End Property

        Partial Public Class InformationMessages
            ''' <summary>
            ''' Has no placeholder, unlike Vendor.InformationalMessages.SaveSuccess, which needs a
            ''' {0} argument.
            ''' </summary>
            Public Shared ReadOnly Property SaveSuccess As String
                Get
                    Return "Eco Social information was saved successfully."
                End Get
            End Property
        End Class
    End Class
End Class
