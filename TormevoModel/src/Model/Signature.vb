Namespace Tormevo.Model
    ''' <summary>
    ''' Signature record, as the view models read it.
    ''' </summary>
    Public Class Signature
        Inherits ModelBase

        Public Property ParentGuardianCareTakerID As Integer?
        Public Property ProxyID As Integer?
        Public Property StaffID As Integer?
        Public Property LocalFilePath As String
        Public Property DateTimeCaptured As Date
        Public Property CapturedByAppUserID As Integer
    End Class
End Namespace
