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

    End Class

End Namespace
