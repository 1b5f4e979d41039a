Namespace Tormevo.Model

    ''' <summary>
    ''' Asset record, as the view models read it.
    ''' </summary>
    Public Class Asset
        Inherits ModelBase

        Public Property ClinicID As Integer
        Public Property Description As String
        Public Property EndDate As Date?
        Public Property IsLocation As Boolean
        Public Property LocalAgencyID As Integer
        Public Property Name As String
        Public Property StartDate As Date
        Public Property StateAgencyID As Integer


        ''' <summary>Stores the asset; returns its ID.</summary>
        Public Function SaveAssetDetails() As Integer
            ID = DataServicesFactory.GetAppointmentDataService().SaveAsset(Me)
            Return ID
        End Function

        ''' <summary>The appointments at the location (a clinic ID when the context is a clinic) that use the asset before the new start date.</summary>
        Public Function CheckCanChangeAssetStartDateByLocation(LocationID As Integer, Context As LocationContext, AssetID As Integer, StartDate As Date) As List(Of AssetEndDateConflictDetails)
            Return DataServicesFactory.GetAppointmentDataService().GetAssetDateConflicts(LocationID, Context, AssetID, StartDate, Nothing)
        End Function

        ''' <summary>The appointments at the location (a clinic ID when the context is a clinic) that use the asset after the new end date.</summary>
        Public Function CheckCanChangeAssetEndDateByLocation(LocationID As Integer, Context As LocationContext, AssetID As Integer, EndDate As Date) As List(Of AssetEndDateConflictDetails)
            Return DataServicesFactory.GetAppointmentDataService().GetAssetDateConflicts(LocationID, Context, AssetID, Nothing, EndDate)
        End Function

        ''' <summary>The assets of the location this asset names (its clinic, else its local agency, else its state agency).</summary>
        Public Function GetAssets() As List(Of Asset)
            If ClinicID <> 0 Then Return AppointmentModule.GetAllAssetsByLocationID(ClinicID, LocationContext.Clinic)
            If LocalAgencyID <> 0 Then Return AppointmentModule.GetAllAssetsByLocationID(LocalAgencyID, LocationContext.LocalAgency)
            Return AppointmentModule.GetAllAssetsByLocationID(StateAgencyID, LocationContext.StateAgency)
        End Function

        ''' <summary>The appointments at the location (a clinic ID when the context is a clinic) that use the asset from today on, which deleting it leaves without it.</summary>
        Public Function CheckCanDeleteAsset(LocationID As Integer, Context As LocationContext, AssetID As Integer) As List(Of AssetEndDateConflictDetails)
            Return CheckCanChangeAssetEndDateByLocation(LocationID, Context, AssetID, TormevoDate.Today.AddDays(-1))
        End Function

        ''' <summary>Removes the asset.</summary>
        Public Sub DeleteAsset()
            DataServicesFactory.GetAppointmentDataService().DeleteAsset(ID)
        End Sub

    End Class

End Namespace
