' Wraps one nutrition education provider record for display, holding an editable name and external
' code alongside the underlying model. The constructor takes Name from the model and ExternalCode
' from its argument. After that, those two values live only in this object's fields, while
' IsIntegrated is read live from the model each time. Deleting goes through a command whose
' handler raises a Yes/No confirmation box and receives the answer in a separate callback.
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.Framework.Logging
Imports System.Windows
Imports System.Windows.Input
Imports Tormevo.Framework.Security

Public Class NutritionEducationProviderVM
    Inherits ViewModelBase
#Region "Member Variables "
    ''' <summary>
    ''' Backing model that IsIntegrated reads through, so it must not be Nothing when that property
    ''' is read.
    ''' </summary>
    Private m_NutritionalEducationProviderModel As NutritionalEducationProvider
    Private m_Name As String
    Private m_ExternalCode As String
#End Region

#Region " Properties "

    ''' <summary>
    ''' Replacing the model raises no change notification, so bindings to IsIntegrated are not
    ''' refreshed by this setter.
    ''' </summary>
    Public Property NutritionalEducationProviderModel() As NutritionalEducationProvider
        Get
            Return m_NutritionalEducationProviderModel
        End Get
        Set(ByVal value As NutritionalEducationProvider)
            m_NutritionalEducationProviderModel = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            RaisePropertyChanged("Name")
        End Set
    End Property
    Public Property ExternalCode() As String
        Get
            Return m_ExternalCode
        End Get
        Set(ByVal value As String)
            m_ExternalCode = value
            RaisePropertyChanged("ExternalCode")
        End Set
    End Property
    Public ReadOnly Property IsIntegrated() As Boolean
        Get
            Return m_NutritionalEducationProviderModel.IsIntegrated
        End Get
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Provider must not be Nothing because its Name is read here. Later edits to Name are not
    ''' written back to the model.
    ''' </summary>
    Public Sub New(Provider As NutritionalEducationProvider, ExternalCode As String)
        m_NutritionalEducationProviderModel = Provider
        m_ExternalCode = ExternalCode
        m_Name = Provider.Name
    End Sub
#End Region

#Region "DeleteSelectedProviderCommand"
    ''' <summary>
    ''' A new RelayCommand bound to OnDeleteSelectedProvider is built on every read of this
    ''' property.
    ''' </summary>
    Public ReadOnly Property DeleteSelectedProviderCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnDeleteSelectedProvider)
        End Get
    End Property

    ''' <summary>
    ''' The confirmation box appears only when the command parameter is an UpdateAppointmentType.
    ''' Any other parameter, including Nothing, does nothing.
    ''' </summary>
    Private Sub OnDeleteSelectedProvider(param As Object)
        If TypeOf (param) Is UpdateAppointmentType Then _
            ShowMessageBox(StringTable.Appointment.AppointmentType.PromptMessages.AppointmentSlotDeleteConfirmation,
                            "Delete Confimation",
                            MessageBoxButton.YesNo,
                            MessageBoxImage.Question,
                            New MessageBoxVM.AButtonPressedEventHandler(AddressOf OnDeleteSelectedProviderConfirmation),
                            False)
    End Sub
    ''' <summary>
    ''' Invoked by the message box once a button is pressed, with the chosen button in e.Result.
    ''' </summary>
    Private Sub OnDeleteSelectedProviderConfirmation(e As MessageBoxButtonPressedEventArgs)
        If e.Result = MessageBoxResult.Yes Then
        End If

    End Sub
#End Region

End Class
