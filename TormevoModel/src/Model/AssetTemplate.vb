Namespace Tormevo.Model

    ''' <summary>
    ''' Asset template record, as the view models read it.
    ''' </summary>
    Public Class AssetTemplate
        Inherits ModelBase

        Public Property AppointmentTemplateDurationType As AppointmentModule.AppointmentTemplateDurationType
        Public Property AppointmentTemplateDurationTypeID As Integer
        Public Property AssetTemplateAssets As List(Of AssetTemplateAsset)
        Public Property ClinicID As Integer
        Public Property CommentThreadID As Integer?
        Public Property Description As String
        Public Property IsEnabled As Boolean
        Public Property Name As String
        Public Property TimeSlots As List(Of AssetTemplateTimeSlot)


        ''' <summary>Stores the template with its time slots and assets.</summary>
        Public Sub SaveAssetTemplate()
            ID = DataServicesFactory.GetAppointmentDataService().SaveAssetTemplate(Me)
        End Sub

    End Class

End Namespace
