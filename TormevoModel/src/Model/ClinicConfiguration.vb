Namespace Tormevo.Model

    ''' <summary>
    ''' A clinic's own settings: its default languages and how its appointment templates are built.
    ''' </summary>
    Public Class ClinicConfiguration
        Inherits ModelBase

        ''' <summary>The settings of the clinic the session works in; Nothing when working at agency level.</summary>
        Public Shared ReadOnly Property Current As ClinicConfiguration
            Get
                Return If(Clinic.Current IsNot Nothing, Clinic.Current.Configuration, Nothing)
            End Get
        End Property

        Public Property ClinicID As Integer
        Public Property lkLanguageReadID As Integer
        Public Property lkLanguageSpokenID As Integer
        Public Property UsesResourceBasedTemplates As Boolean

    End Class

End Namespace
