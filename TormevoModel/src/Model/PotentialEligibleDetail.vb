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
        Public Property ZipCode As String
        Public Property PotentialEligibleID As Integer
        ''' <summary>The population of the unit (state, agency, clinic, county, zip code...) in the WIC category.</summary>
        Public Property Count As Integer

        ''' <summary>Stores the detail rows at once, each under its PotentialEligibleID.</summary>
        Public Shared Sub SaveDetails(Details As List(Of PotentialEligibleDetail))
            DataServicesFactory.GetCommonDataservice().SavePotentialEligibleDetails(Details)
        End Sub

        ''' <summary>RecordCount detail rows that pass the filter, in the sort order, from StartRecord (0 first).</summary>
        Public Shared Function GetPage(StartRecord As Integer, RecordCount As Integer, SortFields As List(Of SortDescription), Filter As PotentialEligibleDetailFilter) As List(Of PotentialEligibleDetail)
            Return DataServicesFactory.GetCommonDataservice().GetPotentialEligibleDetailPage(StartRecord, RecordCount, SortFields, Filter)
        End Function

        ''' <summary>How many detail rows pass the filter.</summary>
        Public Shared Function GetRecordCount(Filter As PotentialEligibleDetailFilter) As Integer
            Return DataServicesFactory.GetCommonDataservice().GetPotentialEligibleDetailCount(Filter)
        End Function
    End Class
End Namespace
