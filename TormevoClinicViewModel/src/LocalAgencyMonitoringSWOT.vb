''' <summary>
''' View model for editing one local agency monitoring S.W.O.T. record in a popup. The two-argument
''' constructor stores the monitoring ID, builds the header and calls Initialize, which loads the
''' matching model record or creates a blank one. That record, exposed as
''' SelectedLocalAgencyMonitoringSWOT, is what Save hands to the model layer. The save, cancel and
''' print commands route to OnSave, OnCancel and OnPrint, which close the popup through ShowPopup,
''' publish a status message through the event aggregator, or raise OKButtonPressed or
''' PrintButtonPressed for the hosting view. The four standalone text properties are not read by
''' Save or Initialize.
''' </summary>
Public Class LocalAgencyMonitoringSWOT
    Inherits ViewModelBase
    Implements ISavable

#Region "Properties"

#Region " Events "
    Public Event OKButtonPressed()
    Public Event PrintButtonPressed()

#End Region

    Private m_GetPrintPreviewTemplates As PrintPreviewTemplate
    Public Property GetPrintPreviewTemplates() As PrintPreviewTemplate
        Get
            Return Me.m_GetPrintPreviewTemplates
        End Get
        Set(ByVal value As PrintPreviewTemplate)
            m_GetPrintPreviewTemplates = value
            RaisePropertyChanged("GetPrintPreviewTemplates")
        End Set
    End Property

    Private m_SelectedLocalAgencyMonitoringSWOT As New Tormevo.Model.LocalAgencyMonitoringSWOT
    Public Property SelectedLocalAgencyMonitoringSWOT() As Tormevo.Model.LocalAgencyMonitoringSWOT
        Get

            Return Me.m_SelectedLocalAgencyMonitoringSWOT
        End Get
        Set(ByVal value As Tormevo.Model.LocalAgencyMonitoringSWOT)
            m_SelectedLocalAgencyMonitoringSWOT = value
            RaisePropertyChanged("SelectedLocalAgencyMonitoringSWOT")
        End Set

    End Property

    ''' <summary>
    ''' Setting this after construction does not reload the record and raises no change
    ''' notification; Initialize reads the field only once, from the constructor.
    ''' </summary>
    Public Property LocalAgencyMonitoringID As Integer
        Get
            Return m_LocalAgencyMonitoringID
        End Get
        Set(ByVal value As Integer)
            m_LocalAgencyMonitoringID = value
        End Set
    End Property
    Private m_LocalAgencyMonitoringID As Integer


    Public Property LocalAgencyHeader As String
        Get
            Return m_LocalAgencyHeader
        End Get
        Set(ByVal value As String)
            m_LocalAgencyHeader = value
            RaisePropertyChanged("LocalAgencyHeader")
        End Set
    End Property
    Private m_LocalAgencyHeader As String

#End Region

    ''' <summary>
    ''' Skips Initialize, so the record stays the empty model from the field initializer with a
    ''' monitoring ID of 0.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_LocalAgencyMonitoringID As Integer, _LocalAgencyName As String)
        ' For example, a name of "Northside" gives the header "Northside S.W.O.T. Analysis"; the
        ' field is set directly, so no change notification is raised here.
        m_LocalAgencyHeader = _LocalAgencyName & " S.W.O.T. Analysis"
        m_LocalAgencyMonitoringID = _LocalAgencyMonitoringID
        Me.HelpLink = Help.Local_Agency_Monitoring_S_W_O_T_Analysis
        ' Must run after the ID is stored, because the lookup reads m_LocalAgencyMonitoringID.
        Initialize()

    End Sub

    Public Property Opportunities As String
        Get
            Return m_Opportunities
        End Get
        Set(ByVal value As String)
            m_Opportunities = value
            RaisePropertyChanged("Opportunities")
        End Set
    End Property
    Private m_Opportunities As String

    Public Property Threats As String
        Get
            Return m_Threats
        End Get
        Set(ByVal value As String)
            m_Threats = value
            RaisePropertyChanged("Threats")
        End Set
    End Property
    Private m_Threats As String

    Public Property Weaknesses As String
        Get
            Return m_Weaknesses
        End Get
        Set(ByVal value As String)
            m_Weaknesses = value
            RaisePropertyChanged("Weaknesses")
        End Set
    End Property
    Private m_Weaknesses As String

    Public Property Strengths As String
        Get
            Return m_Strengths
        End Get
        Set(ByVal value As String)
            m_Strengths = value
            RaisePropertyChanged("Strengths")
        End Set
    End Property
    Private m_Strengths As String

    Public Function Save() As Boolean Implements ISavable.Save
        ' A positive result is taken as the record's ID, so a result of 42 is written back to the
        ' record and the function returns True; for 0 or less nothing is written and the function
        ' returns the Boolean default, False.
        Dim _saveRes = Tormevo.Model.LocalAgencyMonitoringSWOT.AddOrUpdateLocalAgencyMonitoringSWOT(Me.SelectedLocalAgencyMonitoringSWOT)
        If _saveRes > 0 Then
            Me.SelectedLocalAgencyMonitoringSWOT.ID = _saveRes
            Return True
        Else
        End If

    End Function

    Public Function Validate() As Boolean Implements ISavable.Validate

    End Function

    Private Sub Initialize()
        Me.m_SelectedLocalAgencyMonitoringSWOT = Tormevo.Model.LocalAgencyMonitoringSWOT.GetLocalAgencySWOTByLocalAgencyMonitoringID(Me.m_LocalAgencyMonitoringID)
        ' When no record exists for this monitoring, a new one is built with a single space in
        ' each of the four text fields and linked to the current monitoring ID, giving Save a
        ' record to work on.
        If Me.m_SelectedLocalAgencyMonitoringSWOT Is Nothing Then
            m_SelectedLocalAgencyMonitoringSWOT = New Tormevo.Model.LocalAgencyMonitoringSWOT
            m_SelectedLocalAgencyMonitoringSWOT.Strengths = " "
            m_SelectedLocalAgencyMonitoringSWOT.Weaknesses = " "
            m_SelectedLocalAgencyMonitoringSWOT.Opportunities = " "
            m_SelectedLocalAgencyMonitoringSWOT.Threats = " "
            m_SelectedLocalAgencyMonitoringSWOT.LocalAgencyMonitoringID = m_LocalAgencyMonitoringID

        End If
    End Sub

    Private Sub OnSave(ByVal Param As Object)
        ' On failure nothing happens here, so the popup stays open with its edits and no message
        ' is published.
        If Me.Save() Then

            Me.ShowPopup = False
            Dim successmsg = New Clinic.ViewModel.Events.StatusMessageEventArgs("S.W.O.T. was saved successfully.", Events.StatusMessageTypeEnum.Informational)
            EventAggregatorservice.EventService.GetEvent(Of Events.ShowStatusMessageBoxEvent).Publish(successmsg)
        End If
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ' Closes the popup without saving and raises OKButtonPressed, the same event name a host
        ' would use for confirmation, so subscribers cannot tell the two apart.
        Me.ShowPopup = False
        RaiseEvent OKButtonPressed()
    End Sub

    Private Sub OnPrint(ByVal Param As Object)
        ' Printing is left entirely to subscribers of PrintButtonPressed; GetPrintPreviewTemplates
        ' is not read here.
        RaiseEvent PrintButtonPressed()
    End Sub

#Region "UI Stuff"

    Public ReadOnly Property BPSaveCommand As System.Windows.Input.ICommand
        Get
            ' Each read of the property returns a new RelayCommand wrapping the same handler.
            Return New RelayCommand(AddressOf OnSave)
        End Get
    End Property

    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Private m_ShowPopup As Boolean

#End Region

End Class
