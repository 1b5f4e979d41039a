Namespace Tormevo.Model

    ''' <summary>
    ''' A clinic's own settings: its default languages, its printers and how its appointments are templated.
    ''' </summary>
    Public Class ClinicConfiguration
        Inherits ModelBase

        ''' <summary>The settings of the clinic the session works in; Nothing when working at agency level.</summary>
        Public Shared ReadOnly Property Current As ClinicConfiguration
            Get
                Return If(Clinic.Current IsNot Nothing, Clinic.Current.Configuration, Nothing)
            End Get
        End Property

        Public Property CashValueBenefitsPrinterTray As Integer
        Public Property CheckPrinterName As String
        Public Property CheckPrinterTray As Integer
        Public Property ClinicID As Integer
        Public Property FarmersMarketPrinterTray As Integer
        Public Property IsOpenAccessOperation As Boolean?
        Public Property IsOpenAccessOperationPercentageBased As Boolean?
        Public Property lkLanguageReadID As Integer
        Public Property lkLanguageSpokenID As Integer
        Public Property PrinterPassword As String
        Public Property UsesResourceBasedTemplates As Boolean

        ''' <summary>The settings of that clinic; Nothing when none are kept.</summary>
        Public Shared Function GetClinicConfiguration(ClinicID As Integer) As ClinicConfiguration
            Dim clinic As Clinic = DataServicesFactory.GetCommonDataservice().GetClinic(ClinicID)
            Return If(clinic IsNot Nothing, clinic.Configuration, Nothing)
        End Function

    End Class

End Namespace
