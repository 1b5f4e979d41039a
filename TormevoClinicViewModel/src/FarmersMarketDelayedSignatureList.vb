' Shows farmers market food instruments that still lack a signature, as one
' DelayedSignatureHelperClass row per family. Initialize loads the instruments and the clinic's
' participation records and builds the rows. Edit opens a PrintandSign popup, and a saved
' signature rebuilds the list. Void opens a confirmation popup for the voidable instruments. The
' void-success event, subscribed in the constructor and released in Unload, rebuilds the list and
' posts the confirmation text. IsVoidEnabled follows whether any row reports ShouldbeVoided.
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Model.Validation
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.Framework

Public Class FarmersMarketDelayedSignatureList
    Inherits ViewModelBase

#Region "Properties"
    'ItemWithAction is used to store item that edit, void and continue button clicked.
#End Region

#Region "Constructors"
    Public Sub New()

        Initialize()

        ' The handler runs on the UI thread because it rebuilds the bound collection. Unload must
        ' remove this subscription.
        EventAggregatorService.EventService.GetEvent(Of ConfirmVoidFarmersMarketFIVoidWasSuccessful).Subscribe(AddressOf OnVoidSuccessful, ThreadOption.UIThread)

    End Sub
#End Region

#Region "Public Properties"
    Public Property DelayedList() As ObjectModel.ObservableCollection(Of DelayedSignatureHelperClass)
        Get
            Return m_DelayedList
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of DelayedSignatureHelperClass))
            m_DelayedList = value
            RaisePropertyChanged("DelayedList")
        End Set
    End Property

    Public Property PrintandSignVM() As PrintandSign
        Get
            Return m_PrintandSignVM
        End Get
        Set(ByVal value As PrintandSign)
            m_PrintandSignVM = value
            RaisePropertyChanged("PrintandSignVM")
        End Set
    End Property

    Public Property IsVoidEnabled() As Boolean
        Get
            ' A read-only page disables voiding whatever flag the rows have set.
            Return m_IsVoidEnabled AndAlso Not PageIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_IsVoidEnabled = value
            RaisePropertyChanged("IsVoidEnabled")
        End Set
    End Property

    Public Property ConfirmVoidFMFI() As ConfirmVoidFarmersMarketFI
        Get
            Return m_ConfirmVoidFMFI
        End Get
        Set(ByVal value As ConfirmVoidFarmersMarketFI)
            m_ConfirmVoidFMFI = value
            RaisePropertyChanged("ConfirmVoidFMFI")
        End Set
    End Property
#End Region

#Region "Commands"

    Public ReadOnly Property EditCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnEdit, Function() Not PageIsReadOnly)
        End Get
    End Property

    Public ReadOnly Property VoidCommand() As ICommand
        Get
            ' Voiding needs both an editable page and update access to the delayed-signature
            ' dashboard function.
            Return New RelayCommand(AddressOf OnVoid, Function() Not PageIsReadOnly And SecurityManager.HasUpdateAccess(Security.SystemFunction.DashBoard_FarmersMarketDelayedSignatureList))

        End Get
    End Property

    Public ReadOnly Property CancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf Cancel)
        End Get
    End Property

#End Region

#Region "Private Methods"

    Private Sub Initialize()
        HelpLink = Help.Delayed_Signatures_for_Food_Instrument_Issuance
        ' The message box VM is created once and survives the re-initialisations after a save or
        ' void.
        If MessageBoxVM Is Nothing Then
            MessageBoxVM = New MessageBoxVM()
        End If

        ' Initialize runs again after each save and void. Replacing the whole collection raises
        ' DelayedList, so the view rebinds, and the old rows and their handlers are dropped.
        DelayedList = New Collections.ObjectModel.ObservableCollection(Of DelayedSignatureHelperClass)()
        Dim DelayedSignFMFIs As List(Of FarmersMarketFoodInstrument) = FoodIssuance.GetAllDelayedSignatureFarmersMarketFoodInstruments()
        ' Participations are reloaded only when instruments exist. Rows exist only in that case,
        ' so OnEdit always has a participation list to search.
        If DelayedSignFMFIs IsNot Nothing AndAlso DelayedSignFMFIs.Any Then
            ' Instruments without a FamilyID are left out. The nullable key is unwrapped to its
            ' Value for each group.
            Dim groupedByFamilyID = From _FMFI In DelayedSignFMFIs
                    Where _FMFI.FamilyID IsNot Nothing _
                    Group By FamilyID = _FMFI.FamilyID _
                    Into Group _
                    Select familyId = FamilyID.Value, FMFIs = Group

            For Each familyGroup In groupedByFamilyID
                Dim WicId As String = Family.GetWicID(familyGroup.familyId)
                Dim ParentGuardianName As String = Family.GetParentGuardian1FullName(familyGroup.familyId)

                ' Max skips Nothing dates and returns Nothing only when no instrument in the
                ' family has a print date. In that case the latest issue date is shown instead.
                Dim PrintDt As Date? = familyGroup.FMFIs.Max(Function(e) e.PrintDate)
                If PrintDt Is Nothing Then
                    PrintDt = familyGroup.FMFIs.Max(Function(e) e.IssuedDate)
                End If

                Dim DelayedsignVM As New DelayedSignatureHelperClass() With {
                        .Name = ParentGuardianName,
                        .FamilyWicId = WicId,
                        .PrintedDate = PrintDt,
                        .FamilyId = familyGroup.familyId,
                        .FarmersMarketInstruments = familyGroup.FMFIs
                        }

                ' Any row's void selection change re-scans every row, so the Void button reflects
                ' the whole list.
                AddHandler DelayedsignVM.VoidFoodInstrumentsListChanged, Sub()
                                                                             IsVoidEnabled = DelayedList.Where(Function(_Delayedsign) _Delayedsign.ShouldbeVoided()).Any()
                                                                         End Sub

                DelayedList.Add(DelayedsignVM)

            Next
            'get all the food instrument participation
            m_DelayedSignatureFoodInstrumentParticipations = DelayedSignatureFarmersMarketParticipation.GetDelayedSignatureFarmersMarketFoodInstrumentParticipationsByClinicID(Model.Clinic.Current.ID)
        End If
        ' The flag is recomputed here as well, so an empty list leaves Void disabled.
        IsVoidEnabled = DelayedList.Where(Function(_Delayedsign) _Delayedsign.ShouldbeVoided()).Any()

    End Sub

    Private Sub SignatureSaved()
        ' The handler detaches itself before rebuilding, so later popups do not also call it.
        RemoveHandler m_PrintandSignVM.SaveButtonPressed, AddressOf SignatureSaved
        PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.SignatureSavedSucessfully)
        Initialize()
    End Sub


    Private Sub OnEdit(delayedSignatureHelper As DelayedSignatureHelperClass)
        Dim delayedSignFMFIs As List(Of FarmersMarketFoodInstrument) = delayedSignatureHelper.FarmersMarketInstruments.ToList()

        'since these were the FoodPayments from the people that were part of the payee click and changed to non delayed signatures (with a link to the original food payments), pass those along to the printandsign screen.
        Dim delayedSignFMIIds = (From _FMFI In delayedSignFMFIs Select _FMFI.ID).ToList()
        ' Keeps only the participations belonging to this family's instruments, matched by
        ' instrument ID.
        Dim delayedSignFMFIParticipations = m_DelayedSignatureFoodInstrumentParticipations.FindAll(Function(_DSFMFIP) delayedSignFMIIds.Contains(_DSFMFIP.FarmersMarketFoodInstrumentID))
        Dim delayedSignFarmersMarketParticipations = DelayedSignatureFarmersMarketParticipation.CreateDelayedSignatureFarmersMarketParticipations(delayedSignFMFIParticipations)
        ' This must follow the Create call above, because it restores what that call changed.
        DelayedSignatureFMFoodInstrumentFMParticipation.ClearDelayedSignatureFarmersMarketParticipations(delayedSignFMFIParticipations) 'Since CreateDelayedSignatureFarmersMarketParticipations changed the FarmersMarketID of the Participations, put that back so we can change them again and save back a record with that as the original farmersmarketParticipation record.

        ' The popup receives the instruments plus both the new and the original participation
        ' lists.
        PrintandSignVM = New PrintandSign(delayedSignFMFIs, delayedSignFarmersMarketParticipations, delayedSignFMFIParticipations)

        ItemWithAction = delayedSignatureHelper

        ' Marks the pending action as an edit rather than a void. ItemWithAction keeps the row it
        ' applies to.
        m_IsVoid = False
        AddHandler m_PrintandSignVM.SaveButtonPressed, AddressOf SignatureSaved
        m_PrintandSignVM.ShowPopup = True

    End Sub

    Private Sub OnVoid(delayedSignatureHelper As DelayedSignatureHelperClass)
        Dim FMFIsToVoid As New ObjectModel.ObservableCollection(Of FarmersMarketFoodInstrumentsVM)

        ' Only instruments whose FICreationStatusID is 1, 2 or 3 are offered for voiding.
        Dim ValidStatus() As Integer = {1, 2, 3}

        Dim FarmersMarketFIList As List(Of FarmersMarketFoodInstrument) = (From _FMFI In delayedSignatureHelper.FarmersMarketInstruments Where ValidStatus.Contains(_FMFI.FICreationStatusID) Select _FMFI).ToList

        ' If none qualify, no popup opens and only an informational status message is posted.
        If FarmersMarketFIList.Any Then
            For Each _FoodInstrument In FarmersMarketFIList
                FMFIsToVoid.Add(New FarmersMarketFoodInstrumentsVM(_FoodInstrument))
            Next
            m_IsVoid = True
            ConfirmVoidFMFI = New ConfirmVoidFarmersMarketFI(FMFIsToVoid)
            ConfirmVoidFMFI.ShowPopup = True
            ConfirmVoidFMFI.IsPopupResultValid = True

        Else
            PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.ValidationErrorMessages.NoFoodInstrumentVoidable, Events.StatusMessageTypeEnum.Informational)

        End If

    End Sub

    Private Sub OnVoidSuccessful(param As Object)
        ' The list is rebuilt before the message is posted. Clearing the text afterwards stops a
        ' later success from repeating an old confirmation.
        Initialize()
        If ConfirmVoidFMFI IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ConfirmVoidFMFI.ConfirmationMessage) Then
            PostStatusMessage(ConfirmVoidFMFI.ConfirmationMessage)
            ConfirmVoidFMFI.ConfirmationMessage = ""
        End If
    End Sub

    Private Sub Cancel()
        ' Cancel only asks the navigation manager to go back and saves nothing.
        EventAggregatorService.EventService.GetEvent(Of Events.NavigationManagerNavigateBackEvent).Publish(Nothing)
    End Sub

    Public Overrides Sub Unload()
        ' This must match the constructor's subscription, or the handler would keep firing for an
        ' unloaded page.
        EventAggregatorService.EventService.GetEvent(Of ConfirmVoidFarmersMarketFIVoidWasSuccessful).Unsubscribe(AddressOf OnVoidSuccessful)
        MyBase.Unload()
    End Sub
#End Region

#Region "Private member variables"
    Private m_DelayedSignatureFoodInstrumentParticipations As List(Of DelayedSignatureFMFoodInstrumentFMParticipation)
    Private m_IsVoid As Boolean
    Private ItemWithAction As DelayedSignatureHelperClass
    Private m_DelayedList As ObjectModel.ObservableCollection(Of DelayedSignatureHelperClass)
    Private m_PrintandSignVM As PrintandSign
    Private m_IsVoidEnabled As Boolean
    Private m_ConfirmVoidFMFI As ConfirmVoidFarmersMarketFI

#End Region

End Class
