Namespace Tormevo.Model
    ''' <summary>
    ''' Potential Eligible Detail record, as the view models read it.
    ''' </summary>
    Public Class PotentialEligibleDetail
        Inherits ModelBase

        Public Property DataElement As String
        Public Property StateID As Integer?
        Public Property LocalAgencyID As Integer?
        Public Property ClinicID As Integer?
        Public Property CountyID As Integer?
        Public Property ZipCodeID As Integer
        Public Property ZipCodePlus4 As String
        Public Property ZCTA As String
        Public Property CensusTract As String
        Public Property DataElementID As Integer?
        Public Property WICCategoryID As Integer
        Public Property ZipCode As ZipCode
    End Class
End Namespace
