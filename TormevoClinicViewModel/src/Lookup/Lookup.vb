Namespace Lookup

    ''' <summary>
    ''' Codes of lookup tables the screens name in code rather than reading them.
    ''' </summary>
    Public NotInheritable Class Lookup

        Private Sub New()
        End Sub

        Public NotInheritable Class Lookups

            Private Sub New()
            End Sub

            ''' <summary>Communication template types (ctCommunicationTemplateTypeID); 1 is the clinic's.</summary>
            Public Enum TemplateType
                Clinic = 1
                Letter = 2
            End Enum

        End Class

    End Class

End Namespace
