' Issues a family's pending farmers' market food instruments as serialized booklets and records
' who signed for them. The constructor wraps each warehouse item in an IssueFMBookletsHelperVM
' row. Saving first checks each row's serial number against the warehouse's available booklets. It
' then issues the items, and on success hands over to the base save; on any failure it fetches a
' new set of items instead. SaveSignature then pairs instruments with rows by position and stamps
' each with the signature, witness and serial. Cancel deletes the pending instruments and returns
' the booklet items to the warehouse.
Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports Tormevo.Model
Imports Tormevo.Clinic.ViewModel.Services

Public Class IssueFarmersMarketBooklets
    Inherits SignatureVM

    ''' <summary>
    ''' Raised only by SaveSignature, after the saved signature has a non-zero ID and the
    ''' instruments and participations have been saved.
    ''' </summary>
    Public Event SaveSignatureButtonClicked()

    ''' <summary>
    ''' SaveSignature reads this signature's ID even when no new signature was saved, so it must be
    ''' set before that call.
    ''' </summary>
    Private m_SavedSignature As Signature
    Private m_IsFarmersMarket As Boolean
    ''' <summary>
    ''' SaveSignature pairs the first FMBooklet.Count instruments in this list, by position, with
    ''' the entries of m_Items.
    ''' </summary>
    Private m_FarmersMarketFIToIssue As List(Of FarmersMarketFoodInstrument)
    Private m_FMParticipations As List(Of FarmersMarketParticipation)
    Private m_FMBooklet As ObservableCollection(Of IssueFMBookletsHelperVM)
    Private m_Warehouse As Warehouse
    Private m_Items As IList(Of Model.Item)
    Private m_Family As Family

    ''' <summary>
    ''' Raised only by OnCancel, after the popup is hidden.
    ''' </summary>
    Public Event OnPopupClose()

    ''' <summary>
    ''' Hands the family's farmers' market food instruments out as booklets: one row per booklet
    ''' reserved in the clinic's warehouse (Items), signed for under the participations.
    ''' </summary>
    Public Sub New(ByVal FarmersMarketFIToIssue As List(Of FarmersMarketFoodInstrument),
                   ByVal FMParticipations As List(Of FarmersMarketParticipation),
                   ByVal Warehouse As Warehouse,
                   ByVal Items As IList(Of Model.Item))
        m_FarmersMarketFIToIssue = FarmersMarketFIToIssue
        m_FMParticipations = FMParticipations
        m_Warehouse = Warehouse
        m_Items = Items
        If FarmersMarketFIToIssue IsNot Nothing Then
            ' FirstOrDefault over Integer gives 0 when no instrument carries a FamilyID, so
            ' m_Family stays Nothing; for FamilyIDs Nothing, 42, 42 the result is 42.
            Dim familyID = FarmersMarketFIToIssue.Where(Function(_FI) _FI.FamilyID.HasValue).Select(Function(_FI) _FI.FamilyID.Value).FirstOrDefault()
            If familyID <> 0 Then m_Family = Tormevo.Model.Family.GetFamily(familyID)
        End If
        ' A Nothing list yields no rows; otherwise there is one row per item, in list order.
        For Each _Item In If(Items, New List(Of Model.Item))
            FMBooklet.Add(New IssueFMBookletsHelperVM(_Item))
        Next
    End Sub


    ''' <summary>
    ''' GetAnotherSetOfItemsFromInventory replaces this list. SaveSignature reads booklet serials
    ''' from it by index.
    ''' </summary>
    Public Property Items As IList(Of Model.Item)
        Get
            If m_Items Is Nothing Then
                m_Items = New List(Of Model.Item)
            End If
            Return m_Items
        End Get
        Set(value As IList(Of Model.Item))
            m_Items = value
        End Set
    End Property
    Public Property FamilyWitnessListVM As FamilyWitnessList
    Public Property SavedSignature As Signature
        Get
            Return m_SavedSignature
        End Get
        Set(value As Signature)
            m_SavedSignature = value
        End Set
    End Property
    Public Property FMBooklet As ObservableCollection(Of IssueFMBookletsHelperVM)
        Get
            If m_FMBooklet Is Nothing Then
                m_FMBooklet = New ObservableCollection(Of IssueFMBookletsHelperVM)
            End If
            Return m_FMBooklet
        End Get
        Set(value As ObservableCollection(Of IssueFMBookletsHelperVM))
            m_FMBooklet = value
            RaisePropertyChanged("FMBooklet")
        End Set
    End Property
    ''' <summary>
    ''' Appends every row's errors to the page's own errors, so a row whose serial is unavailable is
    ''' reported with the page.
    ''' </summary>
    Public Overrides ReadOnly Property ValidationErrors As IEnumerable(Of System.Tuple(Of String, MessageType))
        Get
            Dim errors = MyBase.ValidationErrors
            For Each fmbooklet As IssueFMBookletsHelperVM In Me.FMBooklet
                errors = errors.Concat(fmbooklet.ValidationErrors)
            Next
            Return errors
        End Get
    End Property
    Public Property Family As Family
        Get
            Return m_Family
        End Get
        Set(value As Family)
            m_Family = value
        End Set
    End Property
    ''' <summary>
    ''' A new command is built on each read. Both save commands are disabled while the page is
    ''' read-only, and cancel is always enabled.
    ''' </summary>
    Public ReadOnly Property OnSaveFakeCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSaveFake, Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property OnSaveCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnSave, Function() Not PageIsReadOnly)
        End Get
    End Property
    Public ReadOnly Property OnCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
    ''' <summary>
    ''' Does nothing unless IsFMChecks is on. A row counts as available when some available item's
    ''' WICSerialNumber equals its serial exactly. For available "1001" and "1002", a row "1002"
    ''' passes and a row "1005" fails. When the lookup returns Nothing or an empty list, every row
    ''' is marked unavailable.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If SystemConfiguration.Current.IsFMChecks Then
            ' m_Warehouse must be set, since its ID is read here.
            Dim lAvailableFMSerialNumbers = Model.Item.GetAllAvailableFarmersMarketBookletSerialNumbers(m_Warehouse.ID)
            If lAvailableFMSerialNumbers IsNot Nothing AndAlso lAvailableFMSerialNumbers.Count <> 0 Then
                For Each booklet In FMBooklet

                    booklet.IsSerialNumberAvailable = lAvailableFMSerialNumbers.FirstOrDefault(Function(e) e.WICSerialNumber = booklet.SerialNr) IsNot Nothing
                    booklet.CheckPreSaveValidation()
                Next
            Else
                For Each booklet In FMBooklet
                    booklet.IsSerialNumberAvailable = False
                    booklet.CheckPreSaveValidation()
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Old errors are cleared first so that IsValid reflects only this check. Items are issued only
    ''' after validation passes. The base save runs only when issuance also succeeds.
    ''' </summary>
    Protected Overrides Sub OnSave(ByVal param As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            If UpdateInventoryTransaction() = False Then
                GetAnotherSetOfItemsFromInventory()
            Else
                MyBase.OnSave(param)
            End If
        Else
            GetAnotherSetOfItemsFromInventory()
        End If
    End Sub
    ''' <summary>
    ''' Follows the same path as OnSave but ends in the base OnSaveFake.
    ''' </summary>
    Protected Overrides Sub OnSaveFake(ByVal param As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()
        If IsValid Then
            IsValidationErrorSummaryVisible = False
            If UpdateInventoryTransaction() = False Then
                GetAnotherSetOfItemsFromInventory()
            Else
                MyBase.OnSaveFake(param)
            End If
        Else
            GetAnotherSetOfItemsFromInventory()
        End If
    End Sub
    ''' <summary>
    ''' Runs only when IsFMChecks is on. It asks the warehouse for as many items as there are
    ''' instruments. With 3 instruments and 2 items returned, all 3 instruments are deleted and a
    ''' low-inventory message is posted; otherwise a deferred message is posted. In both cases the
    ''' popup closes.
    ''' </summary>
    Public Sub GetAnotherSetOfItemsFromInventory()
        If SystemConfiguration.Current.IsFMChecks Then
            m_Items = Model.Item.GetAvailableSerialNumbersCount(m_Warehouse.ID, m_FarmersMarketFIToIssue.Count)
            If m_Items.Count < m_FarmersMarketFIToIssue.Count Then
                PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.LowFMBookletInventory)
                FarmersMarketFoodInstrument.DeleteFMFoodinstruments(m_FarmersMarketFIToIssue)
            Else
                PostStatusMessage(StringTable.Food.FarmersMarket.FoodInstrument.InformationMessages.DifferedFMBooklets)
            End If
            ShowPopup = False
        End If
    End Sub
    ''' <summary>
    ''' Family must be non-Nothing here, since Family.ID is read.
    ''' </summary>
    Public Function UpdateInventoryTransaction() As Boolean
        Dim m_itemIDs As New List(Of Integer)
        Dim m_productId As Integer

        For Each item In FMBooklet

            If SystemConfiguration.Current.IsFMBooklets Then
                ' One unit of each row's item is issued to the family, but only when IsFMBooklets
                ' is on. Item IDs are collected either way.
                m_Warehouse.IssueItemFromInventory(item.ItemID, 1, Family.ID, 0, Nothing, Nothing)
            End If

            m_itemIDs.Add(item.ItemID)
            ' After the loop this holds the last row's ProductID, or 0 when there are no rows.
            m_productId = item.ProductID

        Next

        Dim isSuccessful As Boolean = FarmersMarketFoodInstrument.IsFarmersMarketBookletsIssuanceSuccessful(Family.ID, m_Warehouse.ID, m_productId, m_itemIDs)
        ' Reservation counts are lowered only after a successful issuance, with booklets enabled
        ' and at least one row.
        If isSuccessful AndAlso SystemConfiguration.Current.IsFMBooklets AndAlso FMBooklet IsNot Nothing AndAlso FMBooklet.Any() Then
            Model.Item.LowerWarehouseReservationCounts(m_Warehouse.ID, FMBooklet.Select(Function(fm) fm.GetModel()).ToList())

        End If

        Return isSuccessful
    End Function

    Public Sub SaveSignature()
        If Signature IsNot Nothing Then
            ' The record is saved and becomes the saved signature only when the file save
            ' succeeds.
            If FileService.Current.SaveFile(Signature) Then
                Signature.Save()

                m_SavedSignature = Signature
                RaisePropertyChanged("SavedSignature")
            End If
        End If

        ' With 4 instruments and 3 rows, only the first 3 instruments are updated. The counter i
        ' indexes m_Items in step, so m_Items needs at least as many entries as there are rows.
        If m_SavedSignature.ID <> 0 Then
            Dim i = 0
            For Each item In m_FarmersMarketFIToIssue.Take(FMBooklet.Count)
                item.FICreationStatusID = FoodInstrumentCreationStatus.Sent
                item.PrintDate = TormevoDateTime.Now
                item.SignatureID = m_SavedSignature.ID

                'save the people from the Witness list

                Select Case FamilyWitnessListVM.SelectedWitness.Witnesstype
                    Case FamilyWitnessList.WitnessType.ParentGuardianCaretaker
                        item.SignatureParentGuardianCareTakerID = DirectCast(FamilyWitnessListVM.SelectedWitness.WitnessValue, ParentGuardianCareTaker).ID
                    Case FamilyWitnessList.WitnessType.Proxy
                        item.SignatureProxyID = DirectCast(FamilyWitnessListVM.SelectedWitness.WitnessValue, Proxy).ID
                End Select

                If SystemConfiguration.Current.IsFMBooklets Then

                    ' Nothing initializes the Decimal to 0. An unparsable serial leaves
                    ' item.SerialNumber unchanged.
                    Dim booklet_serial_number As Decimal = Nothing

                    If Decimal.TryParse(m_Items(i).WICSerialNumber, booklet_serial_number) Then
                        item.SerialNumber = booklet_serial_number
                    End If

                End If
                item.AddOrUpdate()
                i += 1

            Next

            ' Participations are saved once, after every instrument has been updated.
            If m_FMParticipations IsNot Nothing Then FarmersMarketParticipation.SaveFMParticipations(m_FMParticipations)

            RaiseEvent SaveSignatureButtonClicked()
        End If
    End Sub
    Private Sub OnOkPressed(ByVal e As MessageBoxButtonPressedEventArgs)
        ' Only an Ok result closes the popup.
        If e.Result = MessageBoxResult.Ok Then
            ShowPopup = False
        End If
    End Sub
    Private Sub OnCancel(ByVal e As Object)
        ' Pending instruments are deleted only when the list has entries. Booklet items go back to
        ' the warehouse only when IsFMBooklets is on and rows exist.
        If m_FarmersMarketFIToIssue IsNot Nothing AndAlso m_FarmersMarketFIToIssue.Count > 0 Then FarmersMarketFoodInstrument.DeleteFMFoodinstruments(m_FarmersMarketFIToIssue)
        If SystemConfiguration.Current.IsFMBooklets AndAlso FMBooklet IsNot Nothing AndAlso FMBooklet.Any() Then
            Model.Item.ReturnWarehouseSerializedItems(m_Warehouse.ID, FMBooklet.Select(Function(fm) fm.GetModel()).ToList())
        End If
        ShowPopup = False
        RaiseEvent OnPopupClose()
    End Sub
End Class
''' <summary>
''' One booklet row. It copies the wrapped item's serial and ID when built, so later edits to the
''' row do not change the item.
''' </summary>
Public Class IssueFMBookletsHelperVM
    Inherits ViewModelBase

    Private m_item As Model.Item
    Private m_SerialNr As String
    Private m_ItemID As Integer
    Private m_IsSelected As Boolean
    Private m_IsSerialNumberAvailable As Boolean

    ''' <summary>
    ''' The item must not be Nothing, because its fields are read at once.
    ''' </summary>
    Public Sub New(ByVal item As Model.Item)
        m_item = item
        m_SerialNr = m_item.WICSerialNumber
        m_ItemID = m_item.ID
        ListenforErrorChanges = True
    End Sub
    Public Property SerialNr As String
        Get
            Return m_SerialNr
        End Get
        Set(value As String)
            ' The new value is stored and validated before the change is announced.
            m_SerialNr = value
            [Validate]("SerialNr")
            RaisePropertyChanged("SerialNr")
        End Set
    End Property
    Public Property ItemID As Integer
        Get
            Return m_ItemID
        End Get
        Set(value As Integer)
            m_ItemID = value
        End Set
    End Property
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)
            m_IsSelected = value
        End Set
    End Property
    Public ReadOnly Property ProductID As Integer
        Get
            Return m_item.ProductID
        End Get
    End Property

    ''' <summary>
    ''' The parent sets this before calling CheckPreSaveValidation. The setter does not revalidate,
    ''' so the flag counts only at the next validation.
    ''' </summary>
    Public Property IsSerialNumberAvailable As Boolean
        Get
            Return m_IsSerialNumberAvailable
        End Get
        Set(value As Boolean)

            m_IsSerialNumberAvailable = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the serial to itself runs Validate through the setter. A row already validated is
    ''' skipped and keeps its earlier result.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        If Not HasBeenValidated("SerialNr") Then
            SerialNr = m_SerialNr
        End If
    End Sub

    ''' <summary>
    ''' Clears the errors for the given property, then adds an unavailability error only for
    ''' "SerialNr" when IsSerialNumberAvailable is False.
    ''' </summary>
    Public Sub [Validate](ByVal propertyName As String)
        ClearValidationErrors(propertyName)
        If String.Equals(propertyName, "SerialNr") Then
            If Not IsSerialNumberAvailable Then
                AddValidationError("SerialNrs", StringTable.IssueFarmersMarketBooklets.ValidationErrorMessages.SerialNumberNotAvailable, MessageType.Erratum)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The parent passes these wrapped items to the warehouse reservation and return calls.
    ''' </summary>
    Public Function GetModel() As Model.Item
        Return m_item
    End Function
End Class
