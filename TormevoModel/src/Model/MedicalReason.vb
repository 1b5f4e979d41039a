Namespace Tormevo.Model
    ''' <summary>
    ''' The medical reason a medical documentation gives.
    ''' </summary>
    Public Class MedicalReason
        Inherits ModelBase

        ''' <summary>The reason as shown.</summary>
        Public Property Name As String
    End Class
End Namespace
