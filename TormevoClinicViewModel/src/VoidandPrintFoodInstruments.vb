' Lets staff pick already-issued WIC or Farmers Market food instruments, void them, issue and
' print replacements, and then open a print-and-sign popup for the refreshed list. A constructor
' stores the process type, the current instruments and any delayed-signature participations, then
' calls Initialize. Initialize wraps each instrument in a selectable row and ties each row's
' selection event to the button-enable check. PrintCommand runs OnPrint, which takes the Farmers
' Market or the WIC path by process type and re-points delayed-signature links from voided to new
' instruments. The popup's save and sign-later events then lead to Signaturesaved or OnCancel,
' which post a message and publish a navigation event.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Framework.Utility
Imports Tormevo.ProxyService
Imports Tormevo.Clinic.ViewModel.Validation
Imports Tormevo.Print.Manager
Imports Tormevo.Clinic.ViewModel.Events
Imports Microsoft.Practices.Composite.Events
Imports Microsoft.Practices.Composite.Presentation.Events
Imports Tormevo.Clinic.ViewModel.StringTable
Imports System.Linq


''' <summary>
''' Every path through the class reads m_SelectedProcesstype, which the constructors set before
''' Initialize runs. Farmers Market types use the m_CurrentFarmersMarketFoodInstrumentsList and
''' m_VoidedFarmersmarket fields; every other type uses the FoodInstrument fields.
''' </summary>
Public Class VoidandPrintFoodInstruments
    Inherits ViewModelBase
    Private m_PrintandSign As PrintandSign
    ''' <summary>
    ''' Rebuilt by Initialize; OnPrint and EnableDisableVoidButton read each row's IsVoided flag
    ''' from it.
    ''' </summary>
    Private m_WICorFarmersMarketFoodInstrumentVM As ObservableCollection(Of WICFIorFarmersMarketFItoVoidandReprint)
    Private m_CurrentFoodInstrumentsList As List(Of FoodInstrument)
    Private m_DelayedSignatureParticipations As List(Of DelayedSignatureParticipation)
    ''' <summary>
    ''' Set just before each List.Find call so that FindFMFI, which takes only the item, can compare
    ''' against it.
    ''' </summary>
    Private m_FMFISerialNumbertoRemove As Decimal
    Private m_NewFarmersMarketFoodInstrumentsList As List(Of FarmersMarketFoodInstrument)
    Private m_VoidedFarmersmarketFoodInstruments As List(Of FarmersMarketFoodInstrument)
    Private m_FarmersmarketFoodInstrumentssenttoPrinter As List(Of FarmersMarketFoodInstrument)
    Private m_CurrentFarmersMarketFoodInstrumentsList As List(Of FarmersMarketFoodInstrument)
    Private m_FMParticipations As List(Of FarmersMarketParticipation)
    Private m_SelectedProcesstype As PrintandSignProcessType
    Private m_FoodInstrumentsIssuedFromInventory As List(Of FoodInstrument)
    Private m_DelayedSignatureFarmersMarketParticipations As List(Of DelayedSignatureFarmersMarketParticipation)
    Private m_SavedNewFarmersMarketFoodInstrumentsList As List(Of FarmersMarketFoodInstrument)
    ''' <summary>
    ''' Holds 0 when the caller passed Nothing, because SetupDefaults uses GetValueOrDefault.
    ''' </summary>
    Private m_FamilyIssuanceDay As Integer
    Private m_EnablePrintandVoidButton As Boolean

    ''' <summary>
    ''' Chosen by the constructor: the WIC title in SetupDefaults, the Farmers Market title in the
    ''' Farmers Market constructor.
    ''' </summary>
    Public Property VoidandPrintTitle As String

    ''' <summary>
    ''' The setter is private, so only EnableDisableVoidButton changes it, and each change raises
    ''' PropertyChanged for the binding.
    ''' </summary>
    Public Property EnablePrintandVoidButton As Boolean
        Get
            Return m_EnablePrintandVoidButton
        End Get
        Private Set(value As Boolean)
            m_EnablePrintandVoidButton = value
            RaisePropertyChanged("EnablePrintandVoidButton")
        End Set
    End Property

    ''' <summary>
    ''' WIC or FarmersMarket Food Instruments Observablecollection to show a list in UI with radio lists to chosoe oneor more FIs to void and print
    ''' </summary>
    Public Property WICorFarmersMarketFoodInstrumentVM As ObservableCollection(Of WICFIorFarmersMarketFItoVoidandReprint)
        Get
            Return m_WICorFarmersMarketFoodInstrumentVM
        End Get
        Set(value As ObservableCollection(Of WICFIorFarmersMarketFItoVoidandReprint))
            m_WICorFarmersMarketFoodInstrumentVM = value
            RaisePropertyChanged("WICorFarmersMarketFoodInstrumentVM")
        End Set
    End Property

    ''' <summary>
    ''' The setter raises no change notification. OnPrint's WIC path replaces the backing field with
    ''' a new list rather than editing the one passed in.
    ''' </summary>
    Public Property CurrentFoodInstrumentsList As List(Of FoodInstrument)
        Get
            Return m_CurrentFoodInstrumentsList
        End Get
        Set(value As List(Of FoodInstrument))
            m_CurrentFoodInstrumentsList = value
        End Set
    End Property

    ''' <summary>
    ''' This list is edited in place by OnPrint's Farmers Market path, so a caller holding the same
    ''' list reference sees voided items removed and new ones inserted.
    ''' </summary>
    Public Property CurrentFarmersMarketFoodInstrumentsList As List(Of FarmersMarketFoodInstrument)
        Get
            Return m_CurrentFarmersMarketFoodInstrumentsList
        End Get
        Set(value As List(Of FarmersMarketFoodInstrument))
            m_CurrentFarmersMarketFoodInstrumentsList = value
        End Set
    End Property


    ''' <summary>
    ''' OnPrint assigns a fresh PrintandSign here, and the change notification lets the view bind to
    ''' the popup.
    ''' </summary>
    Public Property PrintandSignVM As PrintandSign
        Get
            Return m_PrintandSign
        End Get
        Set(value As PrintandSign)
            m_PrintandSign = value
            RaisePropertyChanged("PrintandSignVM")
        End Set
    End Property

    ''' <summary>
    ''' Builds one selectable row per current instrument, using only the list that matches the
    ''' process type. A Nothing list gives an empty collection, and the button then stays disabled.
    ''' </summary>
    Private Sub Initialize()
        Dim _WICorFarmersMarketFoodInstrumentVMObservableCollection As New ObservableCollection(Of WICFIorFarmersMarketFItoVoidandReprint)
        ' Both Farmers Market process types show Farmers Market checks. Every other type,
        ' including DelayedSignatures, shows WIC food instruments.
        Select Case m_SelectedProcesstype
            Case PrintandSignProcessType.FarmersMarketFoodInstruments, PrintandSignProcessType.DelayedSignaturesFarmersMarket
                If m_CurrentFarmersMarketFoodInstrumentsList IsNot Nothing Then
                    For Each _FMFI As FarmersMarketFoodInstrument In m_CurrentFarmersMarketFoodInstrumentsList
                        Dim _FMFIorWICFIVM As New WICFIorFarmersMarketFItoVoidandReprint With {.FarmersmarketFoodInstrumentVM = _FMFI, .IsFarmersMarket = True}
                        ' Each row raises VoidFoodInstrumentsSelected when its selection changes,
                        ' and the button state is recomputed then.
                        AddHandler _FMFIorWICFIVM.VoidFoodInstrumentsSelected, AddressOf EnableDisableVoidButton
                        _WICorFarmersMarketFoodInstrumentVMObservableCollection.Add(_FMFIorWICFIVM)
                    Next
                End If
            Case Else
                If m_CurrentFoodInstrumentsList IsNot Nothing Then
                    For Each _FI As FoodInstrument In m_CurrentFoodInstrumentsList
                        Dim _FIorWICFIVM As New WICFIorFarmersMarketFItoVoidandReprint With {.FoodInstrumentVM = _FI, .IsFarmersMarket = False}
                        AddHandler _FIorWICFIVM.VoidFoodInstrumentsSelected, AddressOf EnableDisableVoidButton
                        _WICorFarmersMarketFoodInstrumentVMObservableCollection.Add(_FIorWICFIVM)
                    Next
                End If
        End Select
        ' Assigned straight to the field, so no PropertyChanged is raised. The constructors run
        ' Initialize before any view binds.
        m_WICorFarmersMarketFoodInstrumentVM = _WICorFarmersMarketFoodInstrumentVMObservableCollection

        ' Must come after the assignment above, because EnableDisableVoidButton reads the
        ' collection. With no row marked, the button starts disabled.
        EnableDisableVoidButton()
    End Sub

#Region "SignLater Events"

    ''' <summary>
    ''' Handles Sign Later button click event to navigate back to carePlan or DelayedSignaturesList screen based on processtype
    ''' </summary>
    Private Sub SignlaterClicked()
        'Treat sign later as a cancel click event
        OnCancel(Nothing)
    End Sub

#End Region

#Region "Enable DisableButton"
    Private Sub EnableDisableVoidButton()
        ' The button is enabled when at least one row is marked; an empty collection gives False.
        EnablePrintandVoidButton = m_WICorFarmersMarketFoodInstrumentVM.Any(Function(x) x.IsVoided)
    End Sub
#End Region

#Region "Print Command"
    Public ReadOnly Property PrintCommand As ICommand
        Get
            ' A new RelayCommand is returned on each read. It can execute only while
            ' PageIsReadOnly is False.
            Return New RelayCommand(AddressOf OnPrint, Function() Not PageIsReadOnly)
        End Get
    End Property

    ''' <summary>
    ''' Voids the marked instruments and prints replacements. On the Farmers Market path the old
    ''' checks are voided only after the new ones are saved. On the WIC path the new instruments are
    ''' issued and linked before the old ones are voided.
    ''' </summary>
    Private Sub OnPrint(value As Object)
        Select Case m_SelectedProcesstype
            Case PrintandSignProcessType.FarmersMarketFoodInstruments, PrintandSignProcessType.DelayedSignaturesFarmersMarket

                'Create new Food instruments based on the voided checks with the exiting First date and Last Date
                'Create new Food Instruments with new Issuance date and PrintDate
                'Add the new Food Instruments to food Instruments Collection and Remove voided Foods Instruments from the collection
                m_NewFarmersMarketFoodInstrumentsList = New List(Of FarmersMarketFoodInstrument)
                m_VoidedFarmersmarketFoodInstruments = New List(Of FarmersMarketFoodInstrument)
                m_FarmersmarketFoodInstrumentssenttoPrinter = New List(Of FarmersMarketFoodInstrument)
                ' Keeps the order of the marked rows. The later loops pair voided and new checks
                ' by index, so this order matters.
                m_VoidedFarmersmarketFoodInstruments = m_WICorFarmersMarketFoodInstrumentVM.Where(Function(_FMFI) _FMFI.IsVoided).Select(Function(_FMFI) _FMFI.FarmersmarketFoodInstrumentVM).ToList
                For Counter = 0 To m_VoidedFarmersmarketFoodInstruments.Count - 1
                    Dim _NewFarmersmarketFoodInstrument As FarmersMarketFoodInstrument
                    ' The replacement copies family, dates, clinic and amount from the voided
                    ' check; only PrintDate is set to today. No serial number or ID is copied.
                    _NewFarmersmarketFoodInstrument = New FarmersMarketFoodInstrument With {
                           .FamilyID = m_VoidedFarmersmarketFoodInstruments(Counter).FamilyID,
                           .FirstUseDate = m_VoidedFarmersmarketFoodInstruments(Counter).FirstUseDate,
                           .LastUseDate = m_VoidedFarmersmarketFoodInstruments(Counter).LastUseDate,
                           .IssuedDate = m_VoidedFarmersmarketFoodInstruments(Counter).IssuedDate,
                           .ExpirationDate = m_VoidedFarmersmarketFoodInstruments(Counter).ExpirationDate,
                           .ClinicID = m_VoidedFarmersmarketFoodInstruments(Counter).ClinicID,
                           .FICreationStatusID = 1,
                           .ObligationAmount = m_VoidedFarmersmarketFoodInstruments(Counter).ObligationAmount,
                        .PrintDate = TormevoDate.Today
                       }

                    ' Saved one by one, before
                    ' ProcessFarmersMarketFoodInstrumentsDelayedSignatures reads the new checks'
                    ' IDs.
                    _NewFarmersmarketFoodInstrument.AddOrUpdate()

                    m_NewFarmersMarketFoodInstrumentsList.Add(_NewFarmersmarketFoodInstrument)
                    m_FarmersmarketFoodInstrumentssenttoPrinter.Add(_NewFarmersmarketFoodInstrument)
                Next

                ' Removes at most one item per voided check: Find returns the first item with a
                ' matching serial. When none matches, Remove gets Nothing and the list is
                ' unchanged.
                For Each _FMFI As FarmersMarketFoodInstrument In m_VoidedFarmersmarketFoodInstruments
                    m_FMFISerialNumbertoRemove = _FMFI.SerialNumber
                    'Remove voided untill success message
                    m_CurrentFarmersMarketFoodInstrumentsList.Remove(m_CurrentFarmersMarketFoodInstrumentsList.Find(AddressOf FindFMFI))
                Next

                ' Update the fields of the newly created participation associates with transferdates in print and void transaction
                For Counter = 0 To m_VoidedFarmersmarketFoodInstruments.Count - 1
                    ' Index pairing is sound because the new list was filled in the same order as
                    ' the voided list. Example: the second voided check's participations go to the
                    ' second new check.
                    m_NewFarmersMarketFoodInstrumentsList(Counter).FarmersMarketFoodInstrumentParticipations = m_VoidedFarmersmarketFoodInstruments(Counter).FarmersMarketFoodInstrumentParticipations
                Next

                'Add the new issued Farmersmarket foodinstruments to the top of currentfarmers marketfid list
                ' so that they appear in section 1 during print and sign process
                m_CurrentFarmersMarketFoodInstrumentsList.InsertRange(0, m_NewFarmersMarketFoodInstrumentsList)

                ' Void Selected Farmers Market Foods Instruments
                Dim _VoidedFarmersmarketFoodInstrumentIDList As List(Of Integer) = m_VoidedFarmersmarketFoodInstruments.Select(Function(_Item) _Item.ID).ToList
                ' Voids by ID with the ToPrintNewFI criteria and True. OnCancel uses Reprint and
                ' False for the same call.
                FoodIssuance.VoidSelectedFarmersMarketFoodInstruments(_VoidedFarmersmarketFoodInstrumentIDList, VoidandPrintFISelectionCriteria.ToPrintNewFI, TormevoDate.Today, True)
                'Process DelayedSignatures 
                ProcessFarmersMarketFoodInstrumentsDelayedSignatures() 'Farmersmarket foodinstruments are not voided when issued as Delayed signature foodinstruments
                'Call CheckProcess PrepareFarmersMarketFoodInstrumentsandPrint
                Dim _CheckProcess As New CheckProcess
                ' Only the new checks are printed. The popup below shows the whole updated list.
                _CheckProcess.PrepareFarmersMarketFoodInstrumentsandPrint(m_FarmersmarketFoodInstrumentssenttoPrinter, Tormevo.Model.Clinic.Current)

                'Show print and Sign Screen with the new list  for signature
                PrintandSignVM = New PrintandSign(m_CurrentFarmersMarketFoodInstrumentsList, m_DelayedSignatureFarmersMarketParticipations, Nothing, True)
                AddHandler m_PrintandSign.SaveButtonPressed, AddressOf Signaturesaved
                AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf SignlaterClicked
                ' Both handlers are attached before the popup is shown, so a save or sign-later
                ' click is always routed back here.
                m_PrintandSign.ShowPopup = True
            Case Else
                ' The WIC path pairs each voided instrument with the issued replacement at the
                ' same index.
                Dim _VoidFoodInstruments As List(Of FoodInstrument) = m_WICorFarmersMarketFoodInstrumentVM.Where(Function(_VFI) _VFI.IsVoided).Select(Function(_VFI) _VFI.FoodInstrumentVM).ToList

                ' Crreate the new food instruments based on the original
                ' Remove the Delayed signature food instruments
                Dim _NewFoodInstruments As New List(Of FoodInstrument)

                ' Each copy keeps family, dates, clinic and print names, and gets a deep copy of
                ' every detail line through CopyTo. The old and new instruments therefore share no
                ' detail objects.
                For Each _VFI As FoodInstrument In _VoidFoodInstruments

                    Dim _NewFI As New FoodInstrument


                    With _NewFI
                        .FamilyID = _VFI.FamilyID
                        .FirstUseDate = _VFI.FirstUseDate
                        .LastUseDate = _VFI.LastUseDate
                        .IssuedDate = _VFI.IssuedDate
                        .ClinicID = _VFI.ClinicID
                        .PrintName = _VFI.PrintName
                        .FirstName = _VFI.FirstName
                        .LastName = _VFI.LastName
                        .ctFICreationStatusID = 1
                        .PrintDate = TormevoDate.Today

                        ' An instrument with a Nothing or empty detail list yields a replacement
                        ' with no detail lines.
                        If _VFI.FoodInstrumentDetails IsNot Nothing AndAlso _VFI.FoodInstrumentDetails.Count <> 0 Then
                            For Each _FID As FoodInstrumentDetail In _VFI.FoodInstrumentDetails
                                Dim _NewFID As New FoodInstrumentDetail
                                _FID.CopyTo(_NewFID)
                                .FoodInstrumentDetails.Add(_NewFID)
                            Next
                        End If

                    End With

                    _NewFoodInstruments.Add(_NewFI)

                Next


                ' Issue the food instruments
                Dim _IssuedFoodInstruments As List(Of FoodInstrument) = Nothing

                ' Offline, the disconnected server ID is passed to the issuing overload. The last
                ' argument is True exactly in this branch.
                If Not DisconnectedParameters.Online() Then
                    _IssuedFoodInstruments = FoodInstrument.IssueFoodInstruments(DisconnectedParameters.DisconnectedServerID, _NewFoodInstruments, 0, Not DisconnectedParameters.Online)
                Else
                    _IssuedFoodInstruments = FoodInstrument.IssueFoodInstruments(_NewFoodInstruments, 0, Not DisconnectedParameters.Online)
                End If

                ' Falls back to loading the family of the first voided instrument when the
                ' navigation manager has no current family.
                Dim _Family As Model.Family = ParticipantServicesNavigationManager.Current.CurrentFamily
                If _Family Is Nothing AndAlso _VoidFoodInstruments.Any Then
                    _Family = Model.Family.GetFamily(_VoidFoodInstruments.First().FamilyID)
                End If

                ' Get delayed signatures
                If m_DelayedSignatureParticipations Is Nothing Then
                    ' Loaded only when the constructor received no delayed-signature list, and
                    ' limited to the current clinic and the Created status.
                    m_DelayedSignatureParticipations = DelayedSignatureParticipation.GetDelayedSignatureParticipationsbyFamilyIdandCreationStatus(_Family.ID, Model.Lookup.FICreationStatusEnum.Created, Tormevo.Model.Clinic.Current.ID)
                End If

                ' Copy the participations from the old food instruments to the new food instruments
                Dim _UpdatedDelayedSignatureFoodInstrumentParticipations As New List(Of DelayedSignatureFoodInstrumentParticipation)

                ' Relies on _IssuedFoodInstruments having the same count and order as
                ' _VoidFoodInstruments. Example: a link to voided ID 10 at index 0 is rewritten to
                ' the ID of issued item 0.
                For c As Integer = 0 To _VoidFoodInstruments.Count - 1
                    For Each _DSP In m_DelayedSignatureParticipations
                        If _DSP IsNot Nothing Then
                            For Each _FI As DelayedSignatureFoodInstrumentParticipation In _DSP.ParticipationToFoodInstruments
                                If _FI.FoodInstrumentID = _VoidFoodInstruments(c).ID Then
                                    ' The link object is edited in place, so
                                    ' m_DelayedSignatureParticipations, which goes to the popup
                                    ' below, already shows the new IDs.
                                    _FI.FoodInstrumentID = _IssuedFoodInstruments(c).ID
                                    _UpdatedDelayedSignatureFoodInstrumentParticipations.Add(_FI)
                                End If
                            Next
                        End If
                    Next
                Next

                If _UpdatedDelayedSignatureFoodInstrumentParticipations.Any Then
                    DelayedSignatureFoodInstrumentParticipation.SaveorUpdatedelayedSignatureParticipationtoFoodinstruments(_UpdatedDelayedSignatureFoodInstrumentParticipations)
                End If

                ' Remove voided from current screen
                Dim _CurrentFoodInstruments = m_CurrentFoodInstrumentsList.ToList

                ' The copy made by ToList just above is edited, and the field then points at the
                ' copy. RemoveAll drops every entry with the voided serial, not only the first.
                For Each _FI As FoodInstrument In _VoidFoodInstruments
                    Dim _FISerialtobeRemoved As Decimal = _FI.SerialNumber

                    _CurrentFoodInstruments.RemoveAll(Function(c) c.SerialNumber = _FISerialtobeRemoved)
                Next

                ' Add the food instruments
                _CurrentFoodInstruments.InsertRange(0, _IssuedFoodInstruments)

                ' The new list holds the issued instruments first, then the remaining current
                ' ones.
                m_CurrentFoodInstrumentsList = _CurrentFoodInstruments

                ' Void the inital food instruments
                Dim _FoodInstrumentIDs As List(Of Integer) = _VoidFoodInstruments.Select(Function(_Item) _Item.ID).ToList

                ' Online, the ID passed is always 1; offline, it is the disconnected server ID.
                Dim selectedClinicID As Integer = If(DisconnectedParameters.Online(), 1, DisconnectedParameters.DisconnectedServerID)

                FoodIssuance.VoidSelectedFoodInstruments(selectedClinicID, _FoodInstrumentIDs, VoidandPrintFISelectionCriteria.ToPrintNewFI, TormevoDate.Today)

                ' print the checks and vouchers
                Dim _CheckProcess As New CheckProcess
                ' Prints only the newly issued instruments, for the family found above.
                _CheckProcess.PrintFoodInstrumentsAndCashValueVouchers(_IssuedFoodInstruments, _Family, Tormevo.Model.Clinic.Current)

                ' Record the print status
                FoodInstrument.UpdatePrintDates(_IssuedFoodInstruments)

                ' The popup gets the updated list, the re-pointed delayed-signature links, the
                ' inventory list from the constructor, and the process type.
                PrintandSignVM = New PrintandSign(m_CurrentFoodInstrumentsList, m_DelayedSignatureParticipations, m_FoodInstrumentsIssuedFromInventory, Nothing, m_SelectedProcesstype, Nothing)
                AddHandler m_PrintandSign.SaveButtonPressed, AddressOf Signaturesaved
                AddHandler m_PrintandSign.SaveLaterButtonClicked, AddressOf SignlaterClicked
                m_PrintandSign.ShowPopup = True
        End Select


    End Sub

#End Region

#Region "Process Farmers Market cash checks "

    ''' <summary>
    ''' Runs only from OnPrint's Farmers Market path, after every new check has been saved and added
    ''' to m_NewFarmersMarketFoodInstrumentsList.
    ''' </summary>
    Private Sub ProcessFarmersMarketFoodInstrumentsDelayedSignatures()


        ' Loaded only when the constructor gave none, using the family of the first voided check.
        ' With no voided checks the field is left as it was.
        If m_DelayedSignatureFarmersMarketParticipations Is Nothing AndAlso m_VoidedFarmersmarketFoodInstruments.Any Then
            Dim _FamilyID As Integer = m_VoidedFarmersmarketFoodInstruments.First().FamilyID
            m_DelayedSignatureFarmersMarketParticipations = DelayedSignatureFarmersMarketParticipation.GetDelayedSignatureFarmersMarketParticipationsByFamilyIDAndStatus(_FamilyID, Model.Lookup.FICreationStatusEnum.Created)
        End If

        ' Copy the participations from the old food instruments to the new food instruments
        Dim _UpdatedDelayedSignatureFoodInstrumentParticipations As New List(Of DelayedSignatureFMFoodInstrumentFMParticipation)

        ' Matches links by voided check ID and rewrites them to the new check at the same index.
        ' The link objects are edited in place, so the list later handed to PrintandSign already
        ' carries the new IDs.
        For c As Integer = 0 To m_VoidedFarmersmarketFoodInstruments.Count - 1
            For Each _DSP In m_DelayedSignatureFarmersMarketParticipations
                If _DSP IsNot Nothing Then
                    For Each _FI As DelayedSignatureFMFoodInstrumentFMParticipation In _DSP.FarmersMarketParticipationToFarmersMarketFoodInstruments
                        If _FI.FarmersMarketFoodInstrumentID = m_VoidedFarmersmarketFoodInstruments(c).ID Then
                            _FI.FarmersMarketFoodInstrumentID = m_NewFarmersMarketFoodInstrumentsList(c).ID
                            _UpdatedDelayedSignatureFoodInstrumentParticipations.Add(_FI)
                        End If
                    Next
                End If
            Next
        Next

        ' Saves only when at least one link was rewritten.
        If _UpdatedDelayedSignatureFoodInstrumentParticipations.Any Then
            DelayedSignatureFMFoodInstrumentFMParticipation.SaveOrUpdateDelayedSignatureFMParticipationToFMFIs(_UpdatedDelayedSignatureFoodInstrumentParticipations)
        End If


    End Sub

#End Region

#Region "Cancel Command"

    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' This command has no CanExecute check, so it can run even when the page is read-only.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' Also runs from the popup's sign-later click. For the FarmersMarketFoodInstruments type it
    ''' voids every instrument in the current list. After OnPrint, that list includes the newly
    ''' printed checks.
    ''' </summary>
    Private Sub OnCancel(value As Object)
        Dim _VoidFoodInstrumentIDs As List(Of Integer)
        'Void the foodinstruments selected and navigate back to carePlan Screen
        'Display success message
        Select Case m_SelectedProcesstype
            Case PrintandSignProcessType.FarmersMarketFoodInstruments
                _VoidFoodInstrumentIDs = (From _FI As FarmersMarketFoodInstrument In CurrentFarmersMarketFoodInstrumentsList
                                                       Select _FI.ID).ToList
                ' Uses the Reprint criteria and False, unlike the void in OnPrint.
                FoodIssuance.VoidSelectedFarmersMarketFoodInstruments(_VoidFoodInstrumentIDs, VoidandPrintFISelectionCriteria.Reprint, TormevoDate.Today, False)
                PostStatusMessage("The Farmers Market Checks have been voided.")
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("CarePlanView")
            Case PrintandSignProcessType.DelayedSignaturesFarmersMarket
                'Delayes signature items are not voided
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("FarmersMarketDelayedSignatureList")
                PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.FarmersMarketFoodInstrumentIssuanceDelayed)
            Case PrintandSignProcessType.DelayedSignatures
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("DelayedSignatureList")
                PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentIssuanceDelayed)
            Case Else
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("CarePlanView")
                PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentIssuanceDelayed)

        End Select
    End Sub

#End Region

#Region "Find FMFI"

    ''' <summary>
    ''' Used as a List.Find predicate; it depends on m_FMFISerialNumbertoRemove being set just
    ''' before the call.
    ''' </summary>
    Private Function FindFMFI(fmfi As FarmersMarketFoodInstrument) As Boolean
        If fmfi.SerialNumber = m_FMFISerialNumbertoRemove Then
            Return True
        End If
        Return False
    End Function

#End Region


#Region "Navigate once Signature Section is saved"
    ''' <summary>
    ''' Runs when the popup's save button is pressed. The success message is posted before
    ''' navigation in every case.
    ''' </summary>
    Private Sub Signaturesaved()
        PostStatusMessage(StringTable.Food.FoodInstrument.InformationMessages.FoodInstrumentIssuanceSuccess)
        ''Navigates back to delayed signature list if its launed from delayed signature list screen else replaces the print screen with careplan view
        Select Case m_SelectedProcesstype
            Case PrintandSignProcessType.DelayedSignatures
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("DelayedSignatureList")
            Case PrintandSignProcessType.DelayedSignaturesFarmersMarket
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("FarmersMarketDelayedSignatureList")
            Case Else
                EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish("CarePlanView")
        End Select
        ' For an Integer, Nothing means 0, so the banner event is published only for a nonzero
        ' day. Example: a day of 5 is published, while Nothing or 0 is skipped. The Farmers Market
        ' constructor never sets this field, so that path never publishes it.
        If m_FamilyIssuanceDay <> Nothing Then
            EventAggregatorservice.EventService.GetEvent(Of UpdateFamilyBannerFoodIssuanceStatusEvent).Publish(m_FamilyIssuanceDay)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shared by the WIC constructors. It stores state first, because Initialize reads the process
    ''' type and the list.
    ''' </summary>
    Private Sub SetupDefaults(FamilyIssuanceDay As Integer?, foodInstruments As List(Of FoodInstrument), SelectedProcesstype As PrintandSignProcessType)
        m_SelectedProcesstype = SelectedProcesstype
        m_FamilyIssuanceDay = FamilyIssuanceDay.GetValueOrDefault
        m_CurrentFoodInstrumentsList = foodInstruments
        VoidandPrintTitle = StringTable.Food.FoodInstrument.PromptMessages.FoodInstrumentstoVoidandPrintTitle
        Initialize()
    End Sub
    ''' <summary>
    ''' Leaves the delayed-signature and inventory fields as Nothing, so OnPrint loads delayed
    ''' signatures itself.
    ''' </summary>
    Public Sub New(FamilyIssuanceDay As Integer?, foodInstrumentsList As List(Of FoodInstrument), processtype As PrintandSignProcessType)
        SetupDefaults(FamilyIssuanceDay, foodInstrumentsList, processtype)
        m_SelectedProcesstype = processtype
    End Sub

    ''' <summary>
    ''' The process type is assigned twice, and the argument wins before Initialize reads it.
    ''' Neither SetupDefaults nor the family issuance day is used here.
    ''' </summary>
    Public Sub New(farmersmarketfoodInstrumentsList As List(Of FarmersMarketFoodInstrument), FMParticipations As List(Of FarmersMarketParticipation), DelayedSignatureFMParticipations As List(Of DelayedSignatureFarmersMarketParticipation), processtype As PrintandSignProcessType)
        m_SelectedProcesstype = PrintandSignProcessType.FarmersMarketFoodInstruments
        m_FMParticipations = FMParticipations
        m_DelayedSignatureFarmersMarketParticipations = DelayedSignatureFMParticipations
        m_CurrentFarmersMarketFoodInstrumentsList = farmersmarketfoodInstrumentsList
        m_SelectedProcesstype = processtype
        VoidandPrintTitle = StringTable.Food.FarmersMarket.FoodInstrument.PromptMessages.FMFoodInstrumentstoVoidandPrintTitle
        Initialize()
    End Sub
    Public Sub New(FamilyIssuanceDay As Integer?, foodInstrumentsList As List(Of FoodInstrument), delayedSignatureParticipations As List(Of DelayedSignatureParticipation), FoodInstrumentsIssuedFromInventory As List(Of FoodInstrument))
        ' Defaults the process type to WICFoodInstruments.
        Me.New(FamilyIssuanceDay, foodInstrumentsList, delayedSignatureParticipations, FoodInstrumentsIssuedFromInventory, PrintandSignProcessType.WICFoodInstruments)

    End Sub

    Public Sub New(FamilyIssuanceDay As Integer?, foodInstrumentsList As List(Of FoodInstrument), delayedSignatureParticipations As List(Of DelayedSignatureParticipation), FoodInstrumentsIssuedFromInventory As List(Of FoodInstrument), processtype As PrintandSignProcessType)
        SetupDefaults(FamilyIssuanceDay, foodInstrumentsList, processtype)
        ' Set after SetupDefaults has already run Initialize. Initialize does not read these
        ' fields; OnPrint does.
        m_DelayedSignatureParticipations = delayedSignatureParticipations
        m_FoodInstrumentsIssuedFromInventory = FoodInstrumentsIssuedFromInventory
    End Sub
End Class
