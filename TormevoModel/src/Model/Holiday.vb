Namespace Tormevo.Model
    ''' <summary>
    ''' Holiday record, as the view models read it.
    ''' </summary>
    Public Class Holiday
        Public Property HolidayDate As Date
        Public Property ClinicID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property StateAgencyID As Integer
        Public Property Name As String
        ''' <summary>The holiday's first day (its date).</summary>
        Public ReadOnly Property StartDate As Date
            Get
                Return HolidayDate
            End Get
        End Property
    End Class
End Namespace
