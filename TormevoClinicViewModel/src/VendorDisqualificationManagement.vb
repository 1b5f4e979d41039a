''' <summary>
''' Screen that manages a vendor's disqualifications: starting a new one (possibly from the
''' investigation that led to it) or showing an existing one, with the vendor's earlier ones.
''' </summary>
Public Class VendorDisqualificationManagement
    Inherits ViewModelBase

    ''' <summary>
    ''' The disqualifications of that vendor; IsNewDisqualification starts a new one, from the
    ''' investigation of that ID when one is given.
    ''' </summary>
    Public Sub New(ByVal VendorID As Integer, ByVal IsNewDisqualification As Boolean, Optional ByVal InvestigationID As Integer? = Nothing)
        Me.VendorID = VendorID
        Me.IsNewDisqualification = IsNewDisqualification
        Me.InvestigationID = InvestigationID
        ' The new disqualification is dated today and tied to the vendor and investigation;
        ' because it is set before Initialize, Initialize does not replace it with the latest
        ' stored one.
        If IsNewDisqualification Then
            Disqualification = New Model.VendorDisqualification With {.VendorID = VendorID, .InvestigationID = InvestigationID, .DisqualificationDate = Model.TormevoDate.Today}
        End If
        Initialize()
    End Sub

    ''' <summary>Shows the disqualification of that ID (a vendor event of the disqualified status change).</summary>
    Public Sub New(ByVal VendorDisqualificationID As Integer)
        Me.VendorDisqualificationID = VendorDisqualificationID
        ' When nothing is found, VendorID stays 0 and InvestigationID stays Nothing, and
        ' Initialize then works with vendor 0.
        Disqualification = Model.VendorDisqualification.GetVendorDisqualification(VendorDisqualificationID)
        If Disqualification IsNot Nothing Then
            VendorID = Disqualification.VendorID
            InvestigationID = Disqualification.InvestigationID
        End If
        Initialize()
    End Sub

    Private Sub Initialize()
        HelpLink = Help.Vendor_Disqualification
        ' The current vendor object is reused when its ID matches; otherwise the vendor is fetched
        ' by ID.
        Vendor = If(VendorShell.CurrentVendor IsNot Nothing AndAlso VendorShell.CurrentVendor.ID = VendorID, VendorShell.CurrentVendor, Model.Vendor.GetVendor(VendorID))
        LoadDisqualifications()
        ' When no disqualification was supplied, the first of the list is shown, which is the
        ' latest because LoadDisqualifications sorts by date descending.
        If Disqualification Is Nothing Then Disqualification = Disqualifications.FirstOrDefault()
        If Disqualification IsNot Nothing AndAlso Disqualification.EndDate.HasValue AndAlso Not Disqualification.IsPermanent Then
            ' Only calendar months are counted and days are ignored: 15 Mar 2024 to 10 Sep 2025
            ' gives (2025-2024)*12 + 9 - 3 = 18. The field is written directly, so the page is not
            ' marked dirty. Permanent disqualifications or ones with no end date leave it Nothing.
            m_MonthsOfDisqualification = (Disqualification.EndDate.Value.Year - Disqualification.DisqualificationDate.Year) * 12 + Disqualification.EndDate.Value.Month - Disqualification.DisqualificationDate.Month
        End If
        ' These are set last so the page starts clean after all the loading above.
        ListenforErrorChanges = True
        PageIsDirty = False
    End Sub

    Public Property VendorID As Integer
    Public Property IsNewDisqualification As Boolean
    Public Property InvestigationID As Integer?
    Public Property VendorDisqualificationID As Integer?

    Public Property Vendor As Model.Vendor

    Private m_Disqualification As Model.VendorDisqualification
    ''' <summary>The disqualification shown (the new one being entered, or the one opened).</summary>
    Public Property Disqualification As Model.VendorDisqualification
        Get
            Return m_Disqualification
        End Get
        Set(value As Model.VendorDisqualification)
            ' CanEdit, DisqualificationDate, IsPermanent and Reason all read through this object,
            ' so their bindings are refreshed too.
            m_Disqualification = value
            RaisePropertyChanged("Disqualification")
            RaisePropertyChanged("CanEdit")
            RaisePropertyChanged("DisqualificationDate")
            RaisePropertyChanged("IsPermanent")
            RaisePropertyChanged("Reason")
        End Set
    End Property

    Private m_Disqualifications As List(Of Model.VendorDisqualification)
    ''' <summary>The vendor's disqualifications, latest first.</summary>
    Public Property Disqualifications As List(Of Model.VendorDisqualification)
        Get
            Return m_Disqualifications
        End Get
        Set(value As List(Of Model.VendorDisqualification))
            m_Disqualifications = value
            RaisePropertyChanged("Disqualifications")
        End Set
    End Property

    ''' <summary>True while the disqualification shown is new (not stored yet): only then can it be edited.</summary>
    Public ReadOnly Property CanEdit As Boolean
        Get
            ' ID 0 marks a disqualification not yet stored; OnSave reads the ID back after Save.
            Return Disqualification IsNot Nothing AndAlso Disqualification.ID = 0
        End Get
    End Property

    ''' <summary>The proposed disqualification date.</summary>
    Public Property DisqualificationDate As Date?
        Get
            ' Returns Nothing while no disqualification is shown.
            Return Disqualification?.DisqualificationDate
        End Get
        Set(value As Date?)
            ' Expects a disqualification to be shown. Clearing the date stores the default Date,
            ' which CheckPreSaveValidation then reports as required.
            Disqualification.DisqualificationDate = value.GetValueOrDefault()
            PageIsDirty = True
            ClearValidationErrors("DisqualificationDate")
            RaisePropertyChanged("DisqualificationDate")
        End Set
    End Property

    ''' <summary>
    ''' Kept only on this screen, not on the model; OnSave turns it into EndDate.
    ''' </summary>
    Private m_MonthsOfDisqualification As Integer?
    Public Property MonthsOfDisqualification As Integer?
        Get
            Return m_MonthsOfDisqualification
        End Get
        Set(value As Integer?)
            m_MonthsOfDisqualification = value
            PageIsDirty = True
            ClearValidationErrors("MonthsOfDisqualification")
            RaisePropertyChanged("MonthsOfDisqualification")
        End Set
    End Property

    Public Property IsPermanent As Boolean
        Get
            Return Disqualification IsNot Nothing AndAlso Disqualification.IsPermanent
        End Get
        Set(value As Boolean)
            Disqualification.IsPermanent = value
            PageIsDirty = True
            ' The months error is cleared because a permanent disqualification needs no months.
            ClearValidationErrors("MonthsOfDisqualification")
            RaisePropertyChanged("IsPermanent")
        End Set
    End Property

    Public Property Reason As String
        Get
            Return Disqualification?.Reason
        End Get
        Set(value As String)
            Disqualification.Reason = value
            PageIsDirty = True
            RaisePropertyChanged("Reason")
        End Set
    End Property

    Public ReadOnly Property SaveCommand As System.Windows.Input.ICommand
        Get
            ' Save is disabled once the shown disqualification has been stored, or whenever an
            ' existing one is opened.
            Return New RelayCommand(AddressOf OnSave, Function() CanEdit)
        End Get
    End Property

    Private Sub LoadDisqualifications()
        Disqualifications = Model.VendorDisqualification.GetVendorDisqualifications(VendorID).OrderByDescending(Function(d) d.DisqualificationDate).ToList()
    End Sub

    ''' <summary>Stores the new disqualification: the vendor's authorization is disqualified until its end.</summary>
    Private Sub OnSave(ByVal param As Object)
        ' Errors are cleared and collected again on every save.
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If Not IsValid Then
            IsValidationErrorSummaryVisible = True
            Return
        End If
        ' EndDate is the date plus the months, for example 15 Jan 2025 + 6 = 15 Jul 2025, or
        ' Nothing when permanent. Value is present here because validation requires more than 0
        ' months unless the disqualification is permanent.
        Disqualification.EndDate = If(IsPermanent, CType(Nothing, Date?), Disqualification.DisqualificationDate.AddMonths(MonthsOfDisqualification.Value))
        Disqualification.Save()
        VendorDisqualificationID = Disqualification.ID
        IsNewDisqualification = False
        PageIsDirty = False
        ' The list is reloaded so the stored disqualification appears in it, and CanEdit is raised
        ' because the ID is no longer 0.
        LoadDisqualifications()
        RaisePropertyChanged("CanEdit")
        PostStatusMessage(StringTable.VendorDisqualification.InformationalMessages.SaveSuccess)
        ' The navigation panel and the current vendor are reloaded so the vendor's new status
        ' shows elsewhere.
        VendorNavigationManager.Current.ReloadNavPanel = True
        VendorShell.RefreshVendor()
    End Sub

    Public Overrides Sub CheckPreSaveValidation()
        ' At most one vendor error is added: already disqualified takes precedence over an
        ' incomplete appeal.
        If Vendor.CurrentVendorAuthorization IsNot Nothing AndAlso Vendor.CurrentVendorAuthorization.VendorAuthorizationStatusID = Tormevo.Utility.Enums.VendorAuthorizationStatusType.Disqualified Then
            AddValidationError("Vendor", StringTable.VendorDisqualification.ValidationErrorMessages.VendorHasBeenDisqualifed, MessageType.Erratum)
        ElseIf Not Vendor.IsCompletelyAppealed Then
            AddValidationError("Vendor", StringTable.VendorDisqualification.ValidationErrorMessages.AppealExhausted, MessageType.Erratum)
        End If
        ' Comparing with Nothing tests for the default Date, as a cleared date picker leaves it.
        If Disqualification.DisqualificationDate = Nothing Then
            AddValidationError("DisqualificationDate", StringTable.VendorDisqualification.ValidationErrorMessages.EffectiveDateRequired, MessageType.Erratum)
        ElseIf Disqualification.DisqualificationDate.Date < Model.TormevoDate.Today Then
            AddValidationError("DisqualificationDate", StringTable.VendorDisqualification.ValidationErrorMessages.EffectiveDateNotPassedDate, MessageType.Erratum)
        End If
        ' A missing months value counts as 0 and fails unless the disqualification is permanent.
        If Not IsPermanent AndAlso MonthsOfDisqualification.GetValueOrDefault() <= 0 Then
            AddValidationError("MonthsOfDisqualification", StringTable.VendorDisqualification.ValidationErrorMessages.MonthsOfDisqualificationRequired, MessageType.Erratum)
        End If
    End Sub

End Class
