Namespace Tormevo.Model.His
    ''' <summary>
    ''' One result of the health information system look-up: its status and the person's
    ''' addresses, assessments, lab results and appointments.
    ''' </summary>
    Public Class outResults
        Public Property status As status()
        Public Property homeaddress As homeaddress()
        Public Property mailaddress As mailaddress()
        Public Property generalphyassess As generalphyassess()
        Public Property statelabtstrslts As statelabtstrslts()
        Public Property inhouselabtstrslts As inhouselabtstrslts()
        Public Property demographics As demographics
        Public Property appointmentsxtimes As appointmentsxtimes()
    End Class
End Namespace
