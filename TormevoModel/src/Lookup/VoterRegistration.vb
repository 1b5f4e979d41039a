Namespace Tormevo.Model.Lookup
    ''' <summary>
    ''' Voter Registration lookup value, as the view models read it.
    ''' </summary>
    Public Class VoterRegistration
        Inherits LookupBase
    End Class
End Namespace
