' Shows medical documentation records in a popup and reports which one the user picks to edit, or
' 0 for a new one, through MedicalDocumentationSelected. The constructor caches the full list.
' MedicalDocumentations filters that cache to unexpired records, or returns all of them when
' ShowPastMedicalDocumentation is set, sorted by effective date either way. Opening the popup
' picks the starting view: an empty cache skips straight to a new record, and a cache holding only
' expired records switches to the past view. Every command handler closes the popup.
Imports Tormevo.Model
Imports Tormevo.Model.Util.CustomExtensions
Imports Tormevo.ProxyService.ProxyService
Imports System.Windows.Input

Public Class MedicalDocumentationList
    Inherits ViewModelBase

#Region "Events"

    Public Event MedicalDocumentationSelected(ByVal medicalDocumentationID As Integer)

#End Region

#Region "Private Backing Variables"
    Private m_ShowPopup As Boolean
    Private m_ShowPastMedicalDocumentation As Boolean = False
    Private m_CachedMedicalDocumentations As List(Of MedicalDocumentation)

#End Region

#Region "Public Properties"
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
            ' Only opening runs these checks. Closing, including the nested close from
            ' OnNewMedicalDocumentation, just stores the value and notifies.
            If value = True Then
                ' With nothing cached, the popup is closed again at once and the selection event
                ' is raised with 0.
                If Me.CachedMedicalDocumentations.Count = 0 Then
                    'bring up nothing, go directly to new medical documentation.
                    OnNewMedicalDocumentation(Nothing)
                Else
                    If Me.MedicalDocumentations.Count = 0 Then
                        'this means the user has only expired medical documentations, so let's jump right to past documentation view
                        ShowPastMedicalDocumentation = True
                    End If
                End If

            End If

        End Set
    End Property

    Public Property ShowPastMedicalDocumentation() As Boolean
        Get
            Return m_ShowPastMedicalDocumentation
        End Get
        Set(ByVal value As Boolean)
            m_ShowPastMedicalDocumentation = value
            ' MedicalDocumentations is derived from this flag, so its change is notified as well.
            RaisePropertyChanged("ShowPastMedicalDocumentation", "MedicalDocumentations")
        End Set
    End Property

    Public ReadOnly Property MedicalDocumentations As System.Collections.ObjectModel.ReadOnlyCollection(Of MedicalDocumentation)
        Get
            Dim mdList As IList(Of MedicalDocumentation)
            If Me.ShowPastMedicalDocumentation Then
                mdList = Me.CachedMedicalDocumentations.OrderBy(Function(_MedDoc) _MedDoc.EffectiveDate).ToList()
            Else
                ' Expiration must be strictly after today, so a record expiring today is left out
                ' of the current view but still appears in the past view.
                mdList = Me.CachedMedicalDocumentations.Where(Function(_MedDoc) _MedDoc.ExpirationDate > Model.TormevoDate.Today.Date).OrderBy(Function(_MedDoc) _MedDoc.EffectiveDate).ToList()
            End If

            ' A new read-only wrapper over a fresh list is built on every read, so callers cannot
            ' add or remove cached items through it.
            Return New System.Collections.ObjectModel.ReadOnlyCollection(Of MedicalDocumentation)(mdList)
        End Get
    End Property

    Private Property CachedMedicalDocumentations As List(Of MedicalDocumentation)
        Get
            Return m_CachedMedicalDocumentations
        End Get
        Set(ByVal value As List(Of MedicalDocumentation))
            m_CachedMedicalDocumentations = value
            RaisePropertyChanged("MedicalDocumentations")
        End Set
    End Property

#End Region

#Region "Commands"

    Public ReadOnly Property EditMedicalDocumentation() As ICommand
        Get
            ' Each read returns a new command. Edit and new both depend on the same CMD10059
            ' feature check to decide whether they can run.
            Return New RelayCommand(AddressOf OnEditMedicalDocumentation, Function() SecurityManager.HasAccess(Model.Security.Feature.CMD10059, True) = True)
        End Get
    End Property
    Public ReadOnly Property NewMedicalDocumentation() As ICommand
        Get
            Return New RelayCommand(AddressOf OnNewMedicalDocumentation, Function() SecurityManager.HasAccess(Model.Security.Feature.CMD10059, True) = True)
        End Get
    End Property


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal medicalDocumentations As List(Of MedicalDocumentation))

        If medicalDocumentations Is Nothing Then
            ' This guard keeps the cache non-Nothing, which ShowPopup and MedicalDocumentations
            ' rely on when they call Count or query it.
            Throw New System.ArgumentException("MedicalDocumentation List is null")
        End If

        Me.CachedMedicalDocumentations = medicalDocumentations

    End Sub

#End Region

#Region "Command Handlers"

    Private Sub OnEditMedicalDocumentation(ByVal o As Object)

        ' The command parameter is expected to be the record's ID. The value 0 is used for a new
        ' record by OnNewMedicalDocumentation.
        Dim medicalDocumentationId As Integer = CType(o, Integer)
        ' The popup is closed before the event is raised, so handlers see it already hidden.
        Me.ShowPopup = False
        RaiseEvent MedicalDocumentationSelected(medicalDocumentationId)

    End Sub

    Private Sub OnNewMedicalDocumentation(ByVal o As Object)

        Me.ShowPopup = False
        RaiseEvent MedicalDocumentationSelected(0)

    End Sub

    Private Sub OnCancel(ByVal o As Object)
        ShowPopup = False
    End Sub

#End Region

End Class
