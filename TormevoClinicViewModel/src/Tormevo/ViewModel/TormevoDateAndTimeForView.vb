' Gives views the application's current date, with the time of day removed, and its current
' date-time, read through Model.TormevoDate and Model.TormevoDateTime.
Imports Tormevo.Clinic.ViewModel
Namespace Global.Tormevo.ViewModel

    Public Module TormevoDateAndTimeForView

        Public ReadOnly Property TormevoDate() As Date
            Get
                Return Model.TormevoDate.Today.Date
            End Get
        End Property

        ''' <summary>
        ''' Unlike TormevoDate, this keeps the time of day.
        ''' </summary>
        Public ReadOnly Property TormevoDateTime() As Date
            Get
                Return Model.TormevoDateTime.Now
            End Get
        End Property

    End Module

End Namespace
