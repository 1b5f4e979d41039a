''' <summary>
''' Popup that prints the food instruments being issued and takes the signature for them. The
''' caller saves through SaveButtonPressed, defers the signature with SaveLaterButtonClicked, and
''' retries a failed EBT issuance with RetryEBTClicked.
''' </summary>
Public Class PrintandSign
    Inherits ViewModelBase

    Public Event SaveButtonPressed()
    Public Event SaveLaterButtonClicked()
    Public Event RetryEBTClicked()

    Private m_ProcessType As PrintandSignProcessType = PrintandSignProcessType.WICFoodInstruments
    Private m_EBTErrorCode As String
    Private m_Family As Model.Family
    Private m_FamilyID As Integer
    Private m_FoodInstruments As List(Of Model.FoodInstrument)
    Private m_FoodInstrumentsFromInventory As List(Of Model.FoodInstrument)
    Private m_FoodInstrumentsFromCAPWarehouse As List(Of Model.FoodInstrument)
    Private m_DelayedSignatureParticipations As List(Of Model.DelayedSignatureParticipation)
    Private m_DelayedSignatureParticipationToFIs As List(Of Model.DelayedSignatureFoodInstrumentParticipation)

    ''' <summary>
    ''' Prints and signs for the family's WIC food instruments issued on an EBT card: EBTErrorCode
    ''' is the EBT host's error (Nothing when the issuance went through), and the instruments whose
    ''' formula came from the clinic's inventory or the CAP warehouse are listed apart.
    ''' </summary>
    Public Sub New(ByVal EBTErrorCode As String, ByVal Family As Model.Family, ByVal FamilyID As Integer,
                   ByVal DelayedSignatureParticipations As List(Of Model.DelayedSignatureParticipation),
                   ByVal DelayedSignatureParticipationToFIs As List(Of Model.DelayedSignatureFoodInstrumentParticipation),
                   ByVal FoodInstruments As List(Of Model.FoodInstrument),
                   ByVal FoodInstrumentsFromInventory As List(Of Model.FoodInstrument),
                   ByVal FoodInstrumentsFromCAPWarehouse As List(Of Model.FoodInstrument))
        m_EBTErrorCode = EBTErrorCode
        m_Family = Family
        m_FamilyID = FamilyID
        m_DelayedSignatureParticipations = DelayedSignatureParticipations
        m_DelayedSignatureParticipationToFIs = DelayedSignatureParticipationToFIs
        m_FoodInstruments = FoodInstruments
        m_FoodInstrumentsFromInventory = FoodInstrumentsFromInventory
        m_FoodInstrumentsFromCAPWarehouse = FoodInstrumentsFromCAPWarehouse
    End Sub

    ''' <summary>Prints and signs for the food instruments of that kind of process (paper instruments, no EBT).</summary>
    Public Sub New(ByVal FoodInstruments As List(Of Model.FoodInstrument),
                   ByVal DelayedSignatureParticipations As List(Of Model.DelayedSignatureParticipation),
                   ByVal FoodInstrumentsFromInventory As List(Of Model.FoodInstrument),
                   ByVal FoodInstrumentsFromCAPWarehouse As List(Of Model.FoodInstrument),
                   ByVal ProcessType As PrintandSignProcessType,
                   ByVal DelayedSignatureParticipationToFIs As List(Of Model.DelayedSignatureFoodInstrumentParticipation))
        m_FoodInstruments = FoodInstruments
        m_DelayedSignatureParticipations = DelayedSignatureParticipations
        m_FoodInstrumentsFromInventory = FoodInstrumentsFromInventory
        m_FoodInstrumentsFromCAPWarehouse = FoodInstrumentsFromCAPWarehouse
        m_ProcessType = ProcessType
        m_DelayedSignatureParticipationToFIs = DelayedSignatureParticipationToFIs
        If FoodInstruments IsNot Nothing Then
            m_FamilyID = FoodInstruments.Where(Function(_FI) _FI.FamilyID.HasValue).Select(Function(_FI) _FI.FamilyID.Value).FirstOrDefault()
        End If
    End Sub

    Public ReadOnly Property ProcessType As PrintandSignProcessType
        Get
            Return m_ProcessType
        End Get
    End Property

    ''' <summary>The EBT host's error for the issuance; Nothing when it went through.</summary>
    Public ReadOnly Property EBTErrorCode As String
        Get
            Return m_EBTErrorCode
        End Get
    End Property

    ''' <summary>The EBT issuance failed: the user can retry it (RetryEBTClicked).</summary>
    Public ReadOnly Property HasEBTError As Boolean
        Get
            Return Not String.IsNullOrEmpty(m_EBTErrorCode)
        End Get
    End Property

    ''' <summary>The name the EBT host's error is kept under.</summary>
    Public ReadOnly Property EBTErrorMessage As String
        Get
            Return If(HasEBTError, If(Model.Lookup.EBTErrorCode.GetErrorCodeName(m_EBTErrorCode), m_EBTErrorCode), Nothing)
        End Get
    End Property

    Public ReadOnly Property Family As Model.Family
        Get
            Return m_Family
        End Get
    End Property

    Public ReadOnly Property FamilyID As Integer
        Get
            Return m_FamilyID
        End Get
    End Property

    Public ReadOnly Property FoodInstruments As List(Of Model.FoodInstrument)
        Get
            Return m_FoodInstruments
        End Get
    End Property

    Public ReadOnly Property FoodInstrumentsFromInventory As List(Of Model.FoodInstrument)
        Get
            Return m_FoodInstrumentsFromInventory
        End Get
    End Property

    Public ReadOnly Property FoodInstrumentsFromCAPWarehouse As List(Of Model.FoodInstrument)
        Get
            Return m_FoodInstrumentsFromCAPWarehouse
        End Get
    End Property

    Public ReadOnly Property DelayedSignatureParticipations As List(Of Model.DelayedSignatureParticipation)
        Get
            Return m_DelayedSignatureParticipations
        End Get
    End Property

    Public ReadOnly Property DelayedSignatureParticipationToFIs As List(Of Model.DelayedSignatureFoodInstrumentParticipation)
        Get
            Return m_DelayedSignatureParticipationToFIs
        End Get
    End Property

    Private m_FarmersMarketFoodInstruments As List(Of Model.FarmersMarketFoodInstrument)
    Private m_FarmersMarketParticipations As List(Of Model.FarmersMarketParticipation)
    Private m_DelayedSignatureFarmersMarketParticipations As List(Of Model.DelayedSignatureFarmersMarketParticipation)
    Private m_DelayedSignatureFMFoodInstrumentFMParticipations As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation)

    ''' <summary>
    ''' Prints and signs for the family's WIC food instruments issued on paper (the family issuance
    ''' screen): the instruments whose formula came from the clinic's inventory or the CAP warehouse
    ''' are listed apart.
    ''' </summary>
    Public Sub New(ByVal FoodInstruments As List(Of Model.FoodInstrument),
                   ByVal DelayedSignatureParticipations As List(Of Model.DelayedSignatureParticipation),
                   ByVal FoodInstrumentsFromInventory As List(Of Model.FoodInstrument),
                   ByVal FoodInstrumentsFromCAPWarehouse As List(Of Model.FoodInstrument),
                   ByVal DelayedSignatureParticipationToFIs As List(Of Model.DelayedSignatureFoodInstrumentParticipation))
        Me.New(FoodInstruments, DelayedSignatureParticipations, FoodInstrumentsFromInventory, FoodInstrumentsFromCAPWarehouse, PrintandSignProcessType.WICFoodInstruments, DelayedSignatureParticipationToFIs)
    End Sub

    ''' <summary>
    ''' Prints and signs for the farmers' market food instruments just issued to the family, with
    ''' the participations they were issued under and the delayed-signature rows saved for them.
    ''' </summary>
    Public Sub New(ByVal FarmersMarketFoodInstruments As List(Of Model.FarmersMarketFoodInstrument),
                   ByVal FarmersMarketParticipations As List(Of Model.FarmersMarketParticipation),
                   ByVal DelayedSignatureFarmersMarketParticipations As List(Of Model.DelayedSignatureFarmersMarketParticipation),
                   ByVal DelayedSignatureFMFoodInstrumentFMParticipations As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation))
        m_ProcessType = PrintandSignProcessType.FarmersMarketFoodInstruments
        m_FarmersMarketFoodInstruments = FarmersMarketFoodInstruments
        m_FarmersMarketParticipations = FarmersMarketParticipations
        m_DelayedSignatureFarmersMarketParticipations = DelayedSignatureFarmersMarketParticipations
        m_DelayedSignatureFMFoodInstrumentFMParticipations = DelayedSignatureFMFoodInstrumentFMParticipations
        SetFamilyIDFromFarmersMarketFoodInstruments()
    End Sub

    ''' <summary>
    ''' Prints and signs for farmers' market food instruments whose signature was delayed, with
    ''' the delayed-signature participations rebuilt from their rows.
    ''' </summary>
    Public Sub New(ByVal FarmersMarketFoodInstruments As List(Of Model.FarmersMarketFoodInstrument),
                   ByVal DelayedSignatureFarmersMarketParticipations As List(Of Model.DelayedSignatureFarmersMarketParticipation),
                   ByVal DelayedSignatureFMFoodInstrumentFMParticipations As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation))
        Me.New(FarmersMarketFoodInstruments, DelayedSignatureFarmersMarketParticipations, DelayedSignatureFMFoodInstrumentFMParticipations, True)
    End Sub

    ''' <summary>
    ''' Prints and signs for farmers' market food instruments with their delayed-signature
    ''' participations: IsDelayedSignature makes it the delayed-signature process, else the plain
    ''' farmers' market process.
    ''' </summary>
    Public Sub New(ByVal FarmersMarketFoodInstruments As List(Of Model.FarmersMarketFoodInstrument),
                   ByVal DelayedSignatureFarmersMarketParticipations As List(Of Model.DelayedSignatureFarmersMarketParticipation),
                   ByVal DelayedSignatureFMFoodInstrumentFMParticipations As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation),
                   ByVal IsDelayedSignature As Boolean)
        m_ProcessType = If(IsDelayedSignature, PrintandSignProcessType.DelayedSignaturesFarmersMarket, PrintandSignProcessType.FarmersMarketFoodInstruments)
        m_FarmersMarketFoodInstruments = FarmersMarketFoodInstruments
        m_DelayedSignatureFarmersMarketParticipations = DelayedSignatureFarmersMarketParticipations
        m_DelayedSignatureFMFoodInstrumentFMParticipations = DelayedSignatureFMFoodInstrumentFMParticipations
        SetFamilyIDFromFarmersMarketFoodInstruments()
    End Sub

    Private Sub SetFamilyIDFromFarmersMarketFoodInstruments()
        If m_FarmersMarketFoodInstruments IsNot Nothing Then
            m_FamilyID = m_FarmersMarketFoodInstruments.Where(Function(_FI) _FI.FamilyID.HasValue).Select(Function(_FI) _FI.FamilyID.Value).FirstOrDefault()
        End If
    End Sub

    Public ReadOnly Property FarmersMarketFoodInstruments As List(Of Model.FarmersMarketFoodInstrument)
        Get
            Return m_FarmersMarketFoodInstruments
        End Get
    End Property

    Public ReadOnly Property FarmersMarketParticipations As List(Of Model.FarmersMarketParticipation)
        Get
            Return m_FarmersMarketParticipations
        End Get
    End Property

    Public ReadOnly Property DelayedSignatureFarmersMarketParticipations As List(Of Model.DelayedSignatureFarmersMarketParticipation)
        Get
            Return m_DelayedSignatureFarmersMarketParticipations
        End Get
    End Property

    Public ReadOnly Property DelayedSignatureFMFoodInstrumentFMParticipations As List(Of Model.DelayedSignatureFMFoodInstrumentFMParticipation)
        Get
            Return m_DelayedSignatureFMFoodInstrumentFMParticipations
        End Get
    End Property

    ''' <summary>
    ''' Voids the instruments of this print that the user picks and prints them again
    ''' (VoidandPrintFoodInstruments), for the same process.
    ''' </summary>
    Public ReadOnly Property VoidandPrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnVoidandPrint)
        End Get
    End Property

    Private Sub OnVoidandPrint(Obj As Object)
        Dim _Family As Model.Family = If(m_Family, ParticipantServicesNavigationManager.Current.CurrentFamily)
        Dim _ViewModel As VoidandPrintFoodInstruments = If(m_FarmersMarketFoodInstruments IsNot Nothing,
            New VoidandPrintFoodInstruments(m_FarmersMarketFoodInstruments, m_FarmersMarketParticipations, m_DelayedSignatureFarmersMarketParticipations, m_ProcessType),
            New VoidandPrintFoodInstruments(If(_Family Is Nothing, Nothing, _Family.IssuanceDay), m_FoodInstruments, m_DelayedSignatureParticipations, m_FoodInstrumentsFromInventory, m_ProcessType))
        ShowPopup = False
        EventAggregatorservice.EventService.GetEvent(Of Events.NavigationManagerNavigateEvent).Publish(New Events.NavMgrNavigationPayload With {.View = "VoidandPrintFoodInstruments", .ViewModel = _ViewModel})
    End Sub

    ''' <summary>The popup's title, for farmers' market or WIC food instruments.</summary>
    Public ReadOnly Property Title As String
        Get
            Return If(m_FarmersMarketFoodInstruments IsNot Nothing, StringTable.Food.FarmersMarket.FoodInstrument.PromptMessages.FMFoodInstrumentPrintandSignTitle, StringTable.Food.FoodInstrument.PromptMessages.FoodInstrumentPrintandSignTitle)
        End Get
    End Property

    Private m_SignatureVM As SignatureVM
    ''' <summary>Takes the family's signature for the instruments; once taken, it is saved with them (OnSave).</summary>
    Public ReadOnly Property SignatureVM As SignatureVM
        Get
            If m_SignatureVM Is Nothing Then
                m_SignatureVM = New SignatureVM(New Model.Signature, MessageBoxVM) With {.PopupTitle = Title}
                AddHandler m_SignatureVM.SaveButtonPressed, AddressOf OnSave
            End If
            Return m_SignatureVM
        End Get
    End Property

    ''' <summary>The WIC instruments of this print, those with formula from the inventory or the CAP warehouse included.</summary>
    Private Function PrintedFoodInstruments() As List(Of Model.FoodInstrument)
        Return {m_FoodInstruments, m_FoodInstrumentsFromInventory, m_FoodInstrumentsFromCAPWarehouse}.Where(Function(_List) _List IsNot Nothing).SelectMany(Function(_List) _List).ToList()
    End Function

    ''' <summary>Prints the instruments (farmers' market checks, or WIC checks and cash value vouchers with their print date).</summary>
    Public ReadOnly Property PrintCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property

    Private Sub OnPrint(Obj As Object)
        If m_FarmersMarketFoodInstruments IsNot Nothing Then
            Call New CheckProcess().PrepareFarmersMarketFoodInstrumentsandPrint(m_FarmersMarketFoodInstruments, Model.Clinic.Current)
        Else
            Dim _FoodInstruments As List(Of Model.FoodInstrument) = PrintedFoodInstruments()
            Call New CheckProcess().PrintFoodInstrumentsAndCashValueVouchers(_FoodInstruments, If(m_Family, Model.Family.GetFamily(m_FamilyID)), Model.Clinic.Current)
            Model.FoodInstrument.UpdatePrintDates(_FoodInstruments)
        End If
    End Sub

    ''' <summary>
    ''' The signature was taken: its file and record are saved (as IssueFarmersMarketBooklets does), the
    ''' instruments are signed with it, and the caller is told (SaveButtonPressed).
    ''' </summary>
    Private Sub OnSave()
        Dim _Signature As Model.Signature = m_SignatureVM.Signature
        If Not Services.FileService.Current.SaveFile(_Signature) Then
            PostStatusMessage(If(String.IsNullOrEmpty(_Signature.LocalFilePath), StringTable.Food.FoodInstrument.ValidationErrorMessages.SignatureRequired, StringTable.Signature.ErrorMessages.SignatureNotSaved), Events.StatusMessageTypeEnum.Warning)
            Exit Sub
        End If
        _Signature.Save()
        If m_FarmersMarketFoodInstruments IsNot Nothing Then
            For Each _FMFI In m_FarmersMarketFoodInstruments
                _FMFI.SignatureID = _Signature.ID
                _FMFI.AddOrUpdate()
            Next
        Else
            Model.FoodIssuance.SignFoodInstruments(_Signature.ID, PrintedFoodInstruments(), m_DelayedSignatureParticipations)
        End If
        ShowPopup = False
        RaiseEvent SaveButtonPressed()
    End Sub

    ''' <summary>Leaves the instruments waiting for the signature (SaveLaterButtonClicked).</summary>
    Public ReadOnly Property SignLaterCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(Obj)
                                        ShowPopup = False
                                        RaiseEvent SaveLaterButtonClicked()
                                    End Sub)
        End Get
    End Property

    ''' <summary>Retries the failed EBT issuance (RetryEBTClicked); only when there is an EBT error.</summary>
    Public ReadOnly Property RetryEBTCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(Obj)
                                        ShowPopup = False
                                        RaiseEvent RetryEBTClicked()
                                    End Sub, Function(Obj) HasEBTError)
        End Get
    End Property

    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(Sub(Obj) ShowPopup = False)
        End Get
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
End Class
