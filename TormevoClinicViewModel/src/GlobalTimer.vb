''' <summary>
''' A stopwatch for timing the steps of sign-in and clinic selection; Clock writes the time since
''' Timer was started to the trace.
''' </summary>
Public NotInheritable Class GlobalTimer

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Timer As New Stopwatch

    Public Shared Sub Clock(Label As String)
        Trace.WriteLine(String.Format("{0}: {1} ms", Label, Timer.ElapsedMilliseconds))
    End Sub
End Class
