Namespace Tormevo.Model
    ''' <summary>
    ''' Potential Eligible record, as the view models read it.
    ''' </summary>
    Public Class PotentialEligible
        Inherits ModelBase

        Public Property PotentialEligibleTypeID As Integer
        Public Property Name As String
        Public Property TrackingDate As Date
        Public Property RepresentedYear As Integer
        Public Property Description As String
        Public Property PotentialEligibleDetail As PotentialEligibleDetail
        Public Property UploadDate As Date
        Public Property PotentialEligibilityType As String
    End Class
End Namespace
