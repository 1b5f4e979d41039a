Namespace Tormevo.Model.His

    ''' <summary>
    ''' The health information system's answer to a look-up of one person: its return holds the
    ''' results (normally one).
    ''' </summary>
    Public Class HisDataResponse
        Public Property [return] As HisDataReturn
    End Class

    ''' <summary>The results of a health information system look-up.</summary>
    Public Class HisDataReturn
        Public Property outresults As outResults()
    End Class

End Namespace
