Namespace Tormevo.Model
    ''' <summary>
    ''' Potential Eligible Detail Filter record, as the view models read it.
    ''' </summary>
    Public Class PotentialEligibleDetailFilter
        Public Property ExcludedIDs As List(Of Integer)
        Public Property ZipCode As String
        Public Property PotentialEligibleID As Integer
        Public Property WicCategoryID As Integer
        Public Property LocalAgencyID As Integer
        Public Property ClinicID As Integer
        Public Property StateID As Integer
        Public Property CountyFipsCode As String
        Public Property ZCTA As String
        Public Property CensusTract As String
    End Class
End Namespace
