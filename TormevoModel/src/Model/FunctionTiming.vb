Namespace Tormevo.Model

    ''' <summary>
    ''' One performance of a clinic function (a step of a family's visit, by its name): when it
    ''' started and ended, at which clinic of which local agency.
    ''' </summary>
    Public Class FunctionTiming
        Inherits ModelBase

        Public Property FunctionName As String
        Public Property ClinicID As Integer
        Public Property LocalAgencyID As Integer
        Public Property StartTime As Date
        Public Property EndTime As Date

    End Class

End Namespace
