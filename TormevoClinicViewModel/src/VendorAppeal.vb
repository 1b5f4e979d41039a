''' <summary>
''' Screen of a vendor's appeal of a sanction or a disqualification: the current vendor's appeal
''' hearings, each shown and saved in the VendorAppealHearing popup. A representative acting for
''' the vendor is added through the VendorRepresentative popup.
''' </summary>
Public Class VendorAppeal
    Inherits ViewModelBase

    ''' <summary>The appeals of the current vendor; a new appeal's hearing is entered first.</summary>
    Public Sub New()
        Me.New(0, True)
    End Sub

    ''' <summary>Shows the appeal (hearing) of that ID; IsNewAppeal starts a new one instead.</summary>
    Public Sub New(ByVal VendorAppealID As Integer, ByVal IsNewAppeal As Boolean)
        Me.VendorAppealID = VendorAppealID
        Me.IsNewAppeal = IsNewAppeal
        HelpLink = Help.Vendor_Hearing_Information
        Vendor = VendorShell.CurrentVendor
        LoadHearings()
        If IsNewAppeal Then
            OnAddHearing(Nothing)
        Else
            Dim model = Hearings.FirstOrDefault(Function(h) h.ID = VendorAppealID)
            If model IsNot Nothing Then OnOpenHearing(model)
        End If
    End Sub

    Public Property VendorAppealID As Integer
    Public Property IsNewAppeal As Boolean

    Public Property Vendor As Model.Vendor

    Private m_Hearings As List(Of Model.VendorAppealHearing)
    ''' <summary>The vendor's appeal hearings, latest requested first.</summary>
    Public Property Hearings As List(Of Model.VendorAppealHearing)
        Get
            Return m_Hearings
        End Get
        Set(value As List(Of Model.VendorAppealHearing))
            m_Hearings = value
            RaisePropertyChanged("Hearings")
        End Set
    End Property

    Private m_SelectedHearing As Model.VendorAppealHearing
    Public Property SelectedHearing As Model.VendorAppealHearing
        Get
            Return m_SelectedHearing
        End Get
        Set(value As Model.VendorAppealHearing)
            m_SelectedHearing = value
            RaisePropertyChanged("SelectedHearing")
        End Set
    End Property

    Private m_VendorAppealHearing As VendorAppealHearing
    ''' <summary>The popup of the hearing being entered or edited.</summary>
    Public Property VendorAppealHearing As VendorAppealHearing
        Get
            Return m_VendorAppealHearing
        End Get
        Set(value As VendorAppealHearing)
            m_VendorAppealHearing = value
            RaisePropertyChanged("VendorAppealHearing")
        End Set
    End Property

    Private m_VendorRepresentative As VendorRepresentative
    ''' <summary>The popup of the representative being added.</summary>
    Public Property VendorRepresentative As VendorRepresentative
        Get
            Return m_VendorRepresentative
        End Get
        Set(value As VendorRepresentative)
            m_VendorRepresentative = value
            RaisePropertyChanged("VendorRepresentative")
        End Set
    End Property

    Public ReadOnly Property AddRepresentativeCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddRepresentative, Function() Vendor IsNot Nothing)
        End Get
    End Property

    Public ReadOnly Property AddHearingCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnAddHearing, Function() Vendor IsNot Nothing)
        End Get
    End Property

    ''' <summary>Opens the hearing given (or the selected one).</summary>
    Public ReadOnly Property OpenHearingCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(param) OnOpenHearing(If(TryCast(param, Model.VendorAppealHearing), SelectedHearing)))
        End Get
    End Property

    Private Sub LoadHearings()
        If Vendor Is Nothing Then
            Hearings = New List(Of Model.VendorAppealHearing)
        Else
            Hearings = Model.VendorAppealHearing.GetVendorAppealHearings(Vendor.ID).OrderByDescending(Function(h) h.RequestedDate).ToList()
        End If
    End Sub

    Private Sub OnAddRepresentative(ByVal param As Object)
        VendorRepresentative = New VendorRepresentative With {.MessageBoxVM = Me.MessageBoxVM, .ShowPopup = True}
        AddHandler VendorRepresentative.SaveButtonPressed, AddressOf OnRepresentativeSaved
    End Sub

    ''' <summary>The popup has stored the representative: it is linked to the current vendor and stored again.</summary>
    Private Sub OnRepresentativeSaved(ByVal Email As String)
        Dim representative = VendorRepresentative.VendorRepresentativeModel
        representative.VendorToVendorRepresentatives = New List(Of Model.VendorToVendorRepresentative) From {
            New Model.VendorToVendorRepresentative With {.VendorID = Vendor.ID, .VendorRepresentativeID = representative.ID}}
        Model.VendorRepresentative.Save(representative)
        PostStatusMessage(StringTable.VendorAppeal.ValidationErrorMessages.DuplicateRepresentative)
    End Sub

    Private Sub OnAddHearing(ByVal param As Object)
        If Vendor Is Nothing Then Return
        ShowHearing(New VendorAppealHearing())
    End Sub

    Private Sub OnOpenHearing(ByVal Hearing As Model.VendorAppealHearing)
        If Hearing Is Nothing Then Return
        SelectedHearing = Hearing
        ShowHearing(New VendorAppealHearing(Hearing))
    End Sub

    Private Sub ShowHearing(ByVal Hearing As VendorAppealHearing)
        If VendorAppealHearing IsNot Nothing Then
            RemoveHandler VendorAppealHearing.UpdatedButtonPressed, AddressOf OnNewHearingEntered
            RemoveHandler VendorAppealHearing.SaveButtonPressed, AddressOf OnHearingSaved
        End If
        AddHandler Hearing.UpdatedButtonPressed, AddressOf OnNewHearingEntered
        AddHandler Hearing.SaveButtonPressed, AddressOf OnHearingSaved
        VendorAppealHearing = Hearing
        Hearing.ShowPopup = True
    End Sub

    ''' <summary>
    ''' The popup hands a new hearing (ID 0) over unsaved: it is stored here for the current vendor,
    ''' with its comments.
    ''' </summary>
    Private Sub OnNewHearingEntered()
        Dim hearing = VendorAppealHearing
        hearing.VendorAppealHearingModel.VendorID = Vendor.ID
        If hearing.ThreadedCommentsVM.PageIsDirty AndAlso hearing.ThreadedCommentsVM.SaveCommentThread(False) Then
            hearing.VendorAppealHearingModel.CommentThreadID = hearing.ThreadedCommentsVM.CommentThreadID
        End If
        VendorAppealID = Model.VendorAppealHearing.Save(hearing.VendorAppealHearingModel)
        IsNewAppeal = False
        hearing.PageIsDirty = False
        OnHearingSaved()
    End Sub

    Private Sub OnHearingSaved()
        PageIsDirty = False
        LoadHearings()
        SelectedHearing = Hearings.FirstOrDefault(Function(h) h.ID = VendorAppealHearing.VendorAppealHearingModel.ID)
        VendorShell.RefreshVendor()
    End Sub

End Class
