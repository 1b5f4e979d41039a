''' <summary>
''' Screen of a monitoring visit to a vendor: its date and type, saved through the model, and its
''' closing (final assessment) in the MonitoringVisitClosure popup.
''' </summary>
Public Class VendorMonitoringVisit
    Inherits ViewModelBase

    ''' <summary>A new monitoring visit to the current vendor, made for no authorization (the vendor folder's command).</summary>
    Public Sub New()
        Me.New(0)
    End Sub

    ''' <summary>Shows that monitoring visit.</summary>
    Public Sub New(ByVal MonitoringVisit As Model.MonitoringVisit)
        MonitoringVisitModel = MonitoringVisit
        Initialize()
    End Sub

    ''' <summary>The monitoring visit of the vendor authorization of that ID: the one it has, else a new one made for it.</summary>
    Public Sub New(ByVal VendorAuthorizationID As Integer)
        Me.VendorAuthorizationID = VendorAuthorizationID
        If VendorAuthorizationID > 0 Then
            Dim authorization = Model.VendorAuthorization.GetVendorAuthorization(VendorAuthorizationID)
            If authorization IsNot Nothing AndAlso authorization.VendorMonitoringVisitID > 0 Then MonitoringVisitModel = Model.MonitoringVisit.GetMonitoringVisitByID(authorization.VendorMonitoringVisitID)
        End If
        If MonitoringVisitModel Is Nothing Then MonitoringVisitModel = New Model.MonitoringVisit()
        Initialize()
    End Sub

    ''' <summary>The monitoring visit of that ID, opened from the investigation that triggered its violations.</summary>
    Public Sub New(ByVal MonitoringVisitID As Integer, ByVal Investigation As Model.VendorInvestigation)
        MonitoringVisitModel = Model.MonitoringVisit.GetMonitoringVisitByID(MonitoringVisitID)
        Me.Investigation = Investigation
        Initialize()
    End Sub

    Private Sub Initialize()
        HelpLink = Help.Monitoring_Visit
        Vendor = VendorShell.CurrentVendor
        If MonitoringVisitModel.ID = 0 Then
            MonitoringVisitModel.DateOfVisit = Model.TormevoDate.Today
            If Vendor IsNot Nothing Then MonitoringVisitModel.VendorID = Vendor.ID
        End If
        ListenforErrorChanges = True
        PageIsDirty = False
    End Sub

    ''' <summary>The visit shown; a new visit has ID 0.</summary>
    Public Property MonitoringVisitModel As Model.MonitoringVisit

    ''' <summary>The authorization a new visit is made for; 0 when an existing visit is shown.</summary>
    Public Property VendorAuthorizationID As Integer

    ''' <summary>The investigation the visit was opened from; Nothing when not opened from one.</summary>
    Public Property Investigation As Model.VendorInvestigation

    Public Property Vendor As Model.Vendor

    Public ReadOnly Property ID As Integer
        Get
            Return If(MonitoringVisitModel Is Nothing, 0, MonitoringVisitModel.ID)
        End Get
    End Property

    Public Property DateOfVisit As Date
        Get
            Return MonitoringVisitModel.DateOfVisit
        End Get
        Set(value As Date)
            MonitoringVisitModel.DateOfVisit = value
            PageIsDirty = True
            ClearValidationErrors("DateOfVisit")
            RaisePropertyChanged("DateOfVisit")
        End Set
    End Property

    Public ReadOnly Property MonitoringVisitTypes As IList(Of Lookup.MonitoringVisitType)
        Get
            Return ConfigurationVM.MonitoringVisitTypes
        End Get
    End Property

    Public Property SelectedMonitoringVisitType As Lookup.MonitoringVisitType
        Get
            Return MonitoringVisitTypes.FirstOrDefault(Function(t) t.ID = MonitoringVisitModel.lkMonitoringVisitTypeID)
        End Get
        Set(value As Lookup.MonitoringVisitType)
            MonitoringVisitModel.lkMonitoringVisitTypeID = If(value Is Nothing, 0, value.ID)
            MonitoringVisitModel.MonitoringVisitType = value?.MonitoringVisitTypeModel
            PageIsDirty = True
            ClearValidationErrors("SelectedMonitoringVisitType")
            RaisePropertyChanged("SelectedMonitoringVisitType")
        End Set
    End Property

    ''' <summary>True once the visit was closed (and not reopened since).</summary>
    Public ReadOnly Property IsClosed As Boolean
        Get
            Return MonitoringVisitModel.ClosedByAppUserID <> 0 AndAlso MonitoringVisitModel.ReopenedDate <= MonitoringVisitModel.CompletedDate
        End Get
    End Property

    Public ReadOnly Property AssessmentName As String
        Get
            Return MonitoringVisitModel.MonitoringVisitAssessment?.Name
        End Get
    End Property

    Private m_MonitoringVisitClosure As MonitoringVisitClosure
    ''' <summary>The popup that closes the visit with its final assessment.</summary>
    Public Property MonitoringVisitClosure As MonitoringVisitClosure
        Get
            Return m_MonitoringVisitClosure
        End Get
        Set(value As MonitoringVisitClosure)
            m_MonitoringVisitClosure = value
            RaisePropertyChanged("MonitoringVisitClosure")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not IsClosed AndAlso Vendor IsNot Nothing)
        End Get
    End Property

    ''' <summary>Closes the visit (or reopens a closed one) with its final assessment.</summary>
    Public ReadOnly Property CloseVisitCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCloseVisit, Function() Vendor IsNot Nothing)
        End Get
    End Property

    Private Sub OnSave(ByVal param As Object)
        If SaveVisit() Then PostStatusMessage(StringTable.MonitoringVisit.InformationalMessages.SaveSuccess)
    End Sub

    ''' <summary>
    ''' Stores the visit; a new visit made for an authorization becomes that authorization's
    ''' monitoring visit. False when the visit is not valid.
    ''' </summary>
    Private Function SaveVisit() As Boolean
        ClearAllValidationErrors()
        If DateOfVisit = Nothing OrElse DateOfVisit.Date > Model.TormevoDate.Today Then
            AddValidationError("DateOfVisit", StringTable.MonitoringVisit.ValidationErrorMessages.DateOfVisit, MessageType.Erratum)
        End If
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return False
        End If
        Dim isNew = MonitoringVisitModel.ID = 0
        MonitoringVisitModel.Save()
        If isNew AndAlso VendorAuthorizationID > 0 Then
            Dim authorization = Model.VendorAuthorization.GetVendorAuthorization(VendorAuthorizationID)
            authorization.VendorMonitoringVisitID = MonitoringVisitModel.ID
            Model.VendorAuthorization.UpdateVendorAuthorization(authorization)
        End If
        PageIsDirty = False
        RaisePropertyChanged("ID")
        Return True
    End Function

    Private Sub OnCloseVisit(ByVal param As Object)
        If MonitoringVisitModel.ID = 0 AndAlso Not SaveVisit() Then Return
        Dim closure As New MonitoringVisitClosure(Vendor.ID, Me, VendorAuthorizationID, If(Investigation Is Nothing, 0, Investigation.ID), IsClosed)
        AddHandler closure.CloseButtonPressed, AddressOf OnVisitClosed
        AddHandler closure.PropertyChanged, AddressOf OnClosurePropertyChanged
        MonitoringVisitClosure = closure
        closure.ShowPopup = True
    End Sub

    ''' <summary>The visit takes the final assessment picked in the closing popup.</summary>
    Private Sub OnClosurePropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "SelectedMonitoringVisitAssessment" Then
            MonitoringVisitModel.MonitoringVisitAssessment = MonitoringVisitClosure.SelectedMonitoringVisitAssessment?.MonitoringVisitAssessmentModel
        End If
    End Sub

    ''' <summary>The closing popup completed the visit in memory: it is stored here.</summary>
    Private Sub OnVisitClosed()
        MonitoringVisitModel.Save()
        PageIsDirty = False
        RaisePropertyChanged("IsClosed")
        RaisePropertyChanged("AssessmentName")
    End Sub
End Class
