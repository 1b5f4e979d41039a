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
        Public Property PotentialEligibleDetail As List(Of PotentialEligibleDetail)
        Public Property UploadDate As Date
        Public Property PotentialEligibilityType As String

        ''' <summary>
        ''' Stores the data set with the detail rows it carries (none when PotentialEligibleDetail is
        ''' Nothing) and drops the stored detail rows of DeletedIDs; a new data set gets its ID.
        ''' </summary>
        Public Sub Save(DeletedIDs As List(Of Integer))
            ID = DataServicesFactory.GetCommonDataservice().SavePotentialEligible(Me, If(DeletedIDs, New List(Of Integer)))
        End Sub

        ''' <summary>The data sets of that type (0: any) whose tracking date falls within the dates given.</summary>
        Public Shared Function SearchPotentialEligibleData(PotentialEligibleTypeID As Integer, StartDate As Date?, EndDate As Date?) As List(Of PotentialEligible)
            Return DataServicesFactory.GetCommonDataservice().SearchPotentialEligibleData(PotentialEligibleTypeID, StartDate, EndDate)
        End Function

        ''' <summary>Deletes the data set with its detail rows; False when there was none.</summary>
        Public Shared Function DeletePotentialEligibleData(ID As Integer) As Boolean
            Return DataServicesFactory.GetCommonDataservice().DeletePotentialEligibleData(ID)
        End Function
    End Class
End Namespace
