Imports Tormevo.Framework.PAF
Imports Tormevo.Framework.ViewModel.Current
Imports Microsoft.Practices.Composite
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Framework.PAF.Util
Imports Tormevo.Model
Imports Tormevo.Framework.PAF.Constants
Imports Tormevo.Framework.PAF.File
Imports Tormevo.Framework.PAF.Reports
Imports Tormevo.Framework.Services
Imports System.Drawing.Printing
Imports System.Windows.Xps

''' <summary>
''' Supports entering a name in a popup and saving it.
''' </summary>
Public Class NameEntry
    Inherits ViewModelBase
    ''' <summary>
    ''' A delegate for the SaveClicked event.
    ''' </summary>
    ''' <param name="Name">The name of what was saved.</param>
    Public Delegate Sub SaveClickedEventHandler(ByVal name As String)


    ''' <summary>
    ''' Raised with the entered name before the popup is hidden.
    ''' </summary>
    Public Event SaveClicked As SaveClickedEventHandler

    Private m_Name As String
    ''' <summary>
    ''' Get/Set the Text value of the textbox.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
            ' SaveButtonEnabled is derived from the name, so bindings must be told it changed too.
            RaisePropertyChanged("Name", "SaveButtonEnabled")
        End Set
    End Property

    Private m_ShowPopup As Boolean

    ''' <summary>
    ''' Set/Get Show popup
    ''' </summary>
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' Get whether the Save Button should be enabled.
    ''' </summary>
    Public ReadOnly Property SaveButtonEnabled() As Boolean
        Get
            ' A name made only of spaces counts as empty.
            Return Not String.IsNullOrWhiteSpace(m_Name)
        End Get
    End Property


    ''' <summary>
    ''' Get the Save process.
    ''' </summary>
    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' A new command is created on each read, and it has no can-execute check. The save
            ' button's enabled state comes only from binding SaveButtonEnabled.
            Return New RelayCommand(AddressOf OnSaveClicked)
        End Get
    End Property

    ''' <summary>
    ''' Process the flow of things when save is clicked.
    ''' </summary>
    Private Sub OnSaveClicked(ByVal o As Object)
        ' Checked again because the command itself never disables. A blank name is ignored and the
        ' popup stays open.
        If SaveButtonEnabled Then
            ' Handlers run before the popup closes, so one that throws leaves it open.
            RaiseEvent SaveClicked(Name)
            ShowPopup = False
        End If
    End Sub
    ''' <summary>
    ''' Get the Cancel process.
    ''' </summary>
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancelClicked)
        End Get
    End Property
    ''' <summary>
    ''' Hides the popup when cancel is clicked.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal o As Object)
        ' Name is not cleared, so the same text shows when the popup opens again.
        ShowPopup = False
    End Sub
End Class
