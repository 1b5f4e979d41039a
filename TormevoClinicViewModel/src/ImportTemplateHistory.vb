' Builds a read-only history of the template imports made into one clinic, for display in a popup.
' The constructor loads the import records for the given clinic and wraps each one in a
' TemplateImported row, which TemplatesImported then exposes. The cancel command only hides the
' popup by clearing ShowHistoryPopup. Each TemplateImported row reads its display fields from the
' wrapped model whenever they are requested.
Imports System.Windows.Input
Imports Tormevo.Utilities.Services
Imports Tormevo.Utilities.Functions
Imports Tormevo.Model
Public Class ImportTemplateHistory
    Inherits ViewModelBase

#Region "Variables"
    Private m_CurrentClinicID As Integer
    Private m_TemplateImportedModels As IList(Of Tormevo.Model.AppointmentTemplateImport)
    ''' <summary>
    ''' Stays Nothing when the load returns Nothing or an empty collection, so bindings get no list
    ''' at all rather than an empty one.
    ''' </summary>
    Private m_TemplatesImported As List(Of TemplateImported)
    Private m_SelectedTemplateImported As TemplateImported
    Private m_ShowHistoryPopup As Boolean
#End Region


#Region "Properites"
    Public Property TemplatesImported() As List(Of TemplateImported)
        Get
            Return m_TemplatesImported
        End Get
        Set(ByVal value As List(Of TemplateImported))
            m_TemplatesImported = value
            RaisePropertyChanged("TemplatesImported")
        End Set
    End Property
    Public Property SelectedTemplateImported() As TemplateImported
        Get
            Return m_SelectedTemplateImported
        End Get
        Set(ByVal value As TemplateImported)
            m_SelectedTemplateImported = value
            RaisePropertyChanged("SelectedTemplateImported")
        End Set
    End Property

    Public Property ShowHistoryPopup() As Boolean
        Get
            Return m_ShowHistoryPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowHistoryPopup = value
            RaisePropertyChanged("ShowHistoryPopup")
        End Set
    End Property


#End Region

#Region "Constructor"
    Public Sub New(ByVal DestinationClinicID As Integer)
        m_CurrentClinicID = DestinationClinicID
        ' The query runs only here, so the history shows the records as they were when the view
        ' model was built and is not reloaded later.
        m_TemplateImportedModels = Tormevo.Model.AppointmentTemplateImport.GetTemplatesImported(m_CurrentClinicID)
        If Not m_TemplateImportedModels Is Nothing AndAlso m_TemplateImportedModels.Count > 0 Then
            m_TemplatesImported = New List(Of TemplateImported)
            For Each TemplateImportedModel As Tormevo.Model.AppointmentTemplateImport In m_TemplateImportedModels
                m_TemplatesImported.Add(New TemplateImported(TemplateImportedModel))
            Next
        End If
        ' The field was filled directly rather than through the TemplatesImported setter, so the
        ' change notification is raised by hand here.
        RaisePropertyChanged("TemplatesImported")
    End Sub

#End Region

#Region "Commands"

    Public ReadOnly Property BPCancelCommand() As ICommand

        Get
            ' Each read of the property creates a new RelayCommand, and no can-execute check is
            ' supplied.
            Return New RelayCommand(AddressOf Me.OnClose)
        End Get
    End Property

    Private Sub OnClose(ByVal e As Object)
        ' Setting the property rather than the field raises the change notification that the view
        ' binds to.
        ShowHistoryPopup = False
    End Sub
#End Region
End Class

Public Class TemplateImported

#Region "Variables"
    ''' <summary>
    ''' The constructor replaces this initial instance with its argument, and every getter below
    ''' reads from the model without a Nothing check.
    ''' </summary>
    Private m_TemplateImportedModel As New Tormevo.Model.AppointmentTemplateImport
#End Region

#Region "Constructor"
    Public Sub New(ByVal TemplateImportedModel As Tormevo.Model.AppointmentTemplateImport)
        m_TemplateImportedModel = TemplateImportedModel
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property TemplateImportedModel As Tormevo.Model.AppointmentTemplateImport
        Get
            Return m_TemplateImportedModel
        End Get
    End Property
    Public ReadOnly Property SourceClinic As String
        Get
            ' SourceClinic is dereferenced directly, so the model must have its source clinic set.
            Return m_TemplateImportedModel.SourceClinic.ClinicName
        End Get
    End Property
    Public ReadOnly Property DestinationClinic As String
        Get
            Return m_TemplateImportedModel.DestinationClinic.ClinicName
        End Get
    End Property
    Public ReadOnly Property ImportedBy As String
        Get
            ' The importer and the import time come from the ModelBase audit fields, so they are
            ' whoever created the record and when it was created.
            Return DirectCast(m_TemplateImportedModel, Tormevo.Model.ModelBase).CreatedBy
        End Get
    End Property
    Public ReadOnly Property ImportedDateTime As Date
        Get
            Return DirectCast(m_TemplateImportedModel, Tormevo.Model.ModelBase).CreatedDate
        End Get
    End Property
    ''' <summary>
    ''' This returns the model's own list instance, so any change made through it also changes the
    ''' wrapped model.
    ''' </summary>
    Public ReadOnly Property AppointmentTemplateImportTemplates As List(Of Tormevo.Model.AppointmentTemplateImportTemplate)
        Get
            Return m_TemplateImportedModel.AppointmentTemplateImportTemplates
        End Get
    End Property
    Public ReadOnly Property AppointmentTemplateImportAppointmentTypes As List(Of Tormevo.Model.AppointmentTemplateImportAppointmentType)
        Get
            Return m_TemplateImportedModel.AppointmentTemplateImportAppointmentTypes
        End Get
    End Property
#End Region
End Class
