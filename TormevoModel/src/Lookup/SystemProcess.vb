Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' System Process lookup value, as the view models read it.
    ''' </summary>
    Public Class SystemProcess
        Inherits LookupBase

        ''' <summary>
        ''' The system process of that SystemProcesses value. The processes are the enum's own, so
        ''' the lookup is built from it: its ID the value, its name the value's name.
        ''' </summary>
        Public Shared Function GetByID(Process As SystemProcesses) As SystemProcess
            Return New SystemProcess With {.ID = Process, .Name = Process.ToString()}
        End Function
    End Class
End Namespace
