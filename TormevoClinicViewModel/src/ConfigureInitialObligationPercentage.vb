' Lets the user pick one of the calculation dates known to the model, loads the obligation
' redemption percentages for that date, and wraps each one in
' ObligationRedemptionPercentageHelperClass so its percentage can be edited. An edit marks its
' wrapper dirty. The page's PageIsDirty getter combines those flags with its own, and that result
' enables SaveCommand. Initialize fills the date list, selects the first date (whose setter
' reloads the list) and then clears the dirty flags. Saving writes each wrapped model object back
' and clears the flags again.
Imports Tormevo.Model
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model.Extensions
Imports Tormevo.Clinic.ViewModel.Events


Public Class ConfigureInitialObligationPercentage
    Inherits ViewModelBase

#Region "Private Variables Public Properties"

    Private m_ShowPopup As Boolean
    Private m_ConfigurInitialObligationPercentageList As ObservableCollection(Of ObligationRedemptionPercentageHelperClass)

    Private m_CalculationDates As List(Of String)
    Private m_SelectedCalculationDate As String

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
    ''' Returns True when any wrapper reports an edit, otherwise the base flag. Setting False also
    ''' clears each wrapper's flag, so a save or reload leaves nothing dirty. Setting True only
    ''' touches the base flag.
    ''' </summary>
    Public Overrides Property PageIsDirty As Boolean
        Get
            If ConfigurInitialObligationPercentageList IsNot Nothing Then
                For Each _obligationRedemptionPercentage In ConfigurInitialObligationPercentageList
                    If _obligationRedemptionPercentage.PageIsDirty Then Return True
                Next
            End If
            Return MyBase.PageIsDirty
        End Get
        Set(value As Boolean)
            If value = False AndAlso ConfigurInitialObligationPercentageList IsNot Nothing Then
                For Each _obligationRedemptionPercentage In ConfigurInitialObligationPercentageList
                    _obligationRedemptionPercentage.PageIsDirty = value
                Next
            End If
            MyBase.PageIsDirty = value
        End Set
    End Property

    Public Property ConfigurInitialObligationPercentageList() As ObservableCollection(Of ObligationRedemptionPercentageHelperClass)
        Get
            Return m_ConfigurInitialObligationPercentageList
        End Get
        Set(ByVal value As ObservableCollection(Of ObligationRedemptionPercentageHelperClass))
            m_ConfigurInitialObligationPercentageList = value
            RaisePropertyChanged("ConfigurInitialObligationPercentageList")
        End Set
    End Property

    Public Property CalculationDates As List(Of String)
        Get
            Return m_CalculationDates
        End Get
        Set(value As List(Of String))
            m_CalculationDates = value
            RaisePropertyChanged("CalculationDates")
        End Set
    End Property

    Public Property SelectedCalculationDate As String
        Get
            Return m_SelectedCalculationDate
        End Get
        Set(value As String)
            m_SelectedCalculationDate = value
            RaisePropertyChanged("SelectedCalculationDate")
            ' Changing the date reloads the list for that date and marks the page dirty, so even
            ' reselecting the same date enables SaveCommand.
            UpdateObligationRedempionPercentageList()
            PageIsDirty = True
        End Set
    End Property

#End Region

#Region "Private Instance Methods"


    ''' <summary>
    ''' Handles a Yes/No/Cancel reply. Yes saves the current list before reloading. No and Cancel
    ''' reload from the model, discarding edits.
    ''' </summary>
    Private Sub Messageboxconfirmation(ByVal args As MessageBoxButtonPressedEventArgs)
        Select Case args.Result
            Case MessageBoxResult.Yes
                OnSave(Nothing)
                Me.Initialize()
            Case MessageBoxResult.No, MessageBoxResult.Cancel
                'Reload without saving
                Me.Initialize()
        End Select
    End Sub

    ''' <summary>
    ''' Saves each wrapped model object in turn, then clears the dirty flags (which disables
    ''' SaveCommand) and posts a status message. The argument is ignored.
    ''' </summary>
    Private Sub OnSave(value As Object)
        For Each _configureInitialObligationPercentage In ConfigurInitialObligationPercentageList
            _configureInitialObligationPercentage.ObligationRedemptionPercentageVM.Save()
        Next
        PageIsDirty = False
        PostStatusMessage(StringTable.InitialObligation.Message.SavedSuccessfully)
    End Sub

    Private Sub OnCancel(value As Object)
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Private Sub Initialize()

        Dim _calculationDates As List(Of DateTime)
        _calculationDates = ObligationRedemptionPercentage.GetObligationRedemptionPercentageCalCulationDates
        ' Dates become short date strings for display. UpdateObligationRedempionPercentageList
        ' parses them back with Date.Parse, and both steps use the current culture, so the round
        ' trip holds.
        CalculationDates = _calculationDates.Select(Function(_CalculationDate As DateTime) _CalculationDate.ToShortDateString()).ToList

        If CalculationDates.Count > 0 Then
            SelectedCalculationDate = CalculationDates(0)
            UpdateObligationRedempionPercentageList()
        End If
        ' This is cleared last because selecting the first date above set PageIsDirty to True.
        PageIsDirty = False
    End Sub

    ''' <summary>
    ''' Builds the new collection in the backing field, bypassing the property setter, and raises a
    ''' single change notification once it is filled. With no date selected, the list becomes empty
    ''' rather than Nothing.
    ''' </summary>
    Private Sub UpdateObligationRedempionPercentageList()
        m_ConfigurInitialObligationPercentageList = New ObservableCollection(Of ObligationRedemptionPercentageHelperClass)()

        If SelectedCalculationDate <> Nothing Then
            Dim _ObligationRedemptionPercentageList = ObligationRedemptionPercentage.GetObligationRedemptionPercentagesbyCalculationDate(Date.Parse(SelectedCalculationDate))
            For Each obligationRedemptionPercentage In _ObligationRedemptionPercentageList
                m_ConfigurInitialObligationPercentageList.Add(New ObligationRedemptionPercentageHelperClass(obligationRedemptionPercentage))
            Next
        End If
        RaisePropertyChanged("ConfigurInitialObligationPercentageList")
    End Sub

#End Region

#Region "Public Commands"

    Public ReadOnly Property SaveCommand As ICommand
        Get
            ' Enabled only when the page is editable and some row or the page itself is dirty. A
            ' new RelayCommand is built on each read.
            Return New RelayCommand(AddressOf OnSave, Function(value) Not PageIsReadOnly And PageIsDirty)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        Me.PageTitle = "Configure Obligation Redemption Percentage"
        Me.HelpLink = Help.Configure_Initial_Obligation_Percentage
        Initialize()

    End Sub

#End Region

End Class
''' <summary>
'''  A view-model wrapper for the ObligationRedemptionPercentage model-object.
''' </summary>
''' 
Public Class ObligationRedemptionPercentageHelperClass
    Inherits ViewModelBase

#Region "Private Variable Public Properties"

    ''' <summary>
    ''' The wrapped model object. The setter below writes edits straight into it, so calling Save on
    ''' ObligationRedemptionPercentageVM persists them.
    ''' </summary>
    Private m_ObligationRedemptionPercentage As ObligationRedemptionPercentage

    Public Sub New(obligationRedemptionPercentage As ObligationRedemptionPercentage)
        Me.m_ObligationRedemptionPercentage = obligationRedemptionPercentage
    End Sub

    Public ReadOnly Property FICreationStatus As String
        Get
            ' Shows the name of the model's status object, read on each access.
            Return m_ObligationRedemptionPercentage.FICreationStatus.Name
        End Get
    End Property

    Public Property RedemptionPercentage As Decimal
        Get
            Return m_ObligationRedemptionPercentage.RedemptionPercentage
        End Get
        Set(value As Decimal)
            m_ObligationRedemptionPercentage.RedemptionPercentage = value
            ' The parent's PageIsDirty getter looks for this flag when deciding whether to enable
            ' SaveCommand.
            PageIsDirty = True
            RaisePropertyChanged("RedemptionPercentage")
        End Set
    End Property

    Public ReadOnly Property ObligationRedemptionPercentageVM() As ObligationRedemptionPercentage
        Get
            Return Me.m_ObligationRedemptionPercentage
        End Get
    End Property

#End Region


End Class
