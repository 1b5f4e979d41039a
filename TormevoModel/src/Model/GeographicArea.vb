Namespace Tormevo.Model
    ''' <summary>
    ''' Geographic Area record, as the view models read it.
    ''' </summary>
    Public Class GeographicArea
        Inherits ModelBase

        Public Property GeographicAreaDefinitions As List(Of GeographicAreaDefinition)
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property Abbreviation As String
        Public Property GeographicAreaUnitID As Integer
        Public Property IsCorporate As Boolean
        ''' <summary>How many vendors may be authorized in the area; Nothing for no limit.</summary>
        Public Property Slots As Integer?

        Public Shared Function GetAllGeographicArea() As List(Of GeographicArea)
            Return DataServicesFactory.GetVendorDataservice().GetAllGeographicArea()
        End Function

        ''' <summary>
        ''' The active area a vendor at that county and zip code falls in: by its county when the area is
        ''' defined by counties, by its zip code when by zip codes; Nothing when none.
        ''' </summary>
        Public Shared Function DetermineGeographicArea(CountyID As Integer, ZipCode As String) As GeographicArea
            Return GetAllGeographicArea().FirstOrDefault(Function(_A) _A.IsActive AndAlso _A.GeographicAreaDefinitions IsNot Nothing AndAlso
                                                             _A.GeographicAreaDefinitions.Any(Function(_D) _D.CountyID = CountyID OrElse (ZipCode IsNot Nothing AndAlso ZipCode = _D.ZipCode)))
        End Function

        ''' <summary>How many vendors are located in the area.</summary>
        Public Shared Function GetNumberOfVendorsInGeographicArea(GeographicAreaID As Integer) As Integer
            Return DataServicesFactory.GetVendorDataservice().GetNumberOfVendorsInGeographicArea(GeographicAreaID)
        End Function

        ''' <summary>A copy to edit, with its own list of definitions; the original stays as listed.</summary>
        Public Shared Function Copy(Area As GeographicArea) As GeographicArea
            Dim Result = DirectCast(Area.MemberwiseClone(), GeographicArea)
            Result.GeographicAreaDefinitions = If(Area.GeographicAreaDefinitions Is Nothing, New List(Of GeographicAreaDefinition), New List(Of GeographicAreaDefinition)(Area.GeographicAreaDefinitions))
            Return Result
        End Function

        ''' <summary>Saves the area with its definitions and returns it as saved.</summary>
        Public Function Save() As GeographicArea
            Return DataServicesFactory.GetVendorDataservice().SaveGeographicArea(Me)
        End Function
    End Class
End Namespace
