' Builds the display model for one returned-formula journal entry. Initialize loads the
' ReturnedFormula for the history item's ActivityId and turns its voided and issued food
' instruments, plus any inventory movements, into VoidFoodInstrument and IssuedFoodInstrument
' rows, subcategory labels and can totals. There are two paths. An increase within the same
' subcategory yields issued rows only. An exchange yields void rows, cans returned to inventory
' and issued rows. Both paths then add cans issued from inventory, and each row class converts its
' quantity into cans through its food subcategory, using a first-use date and an issue date.
Imports Tormevo.Model
Public Class ReturnedFormulaJournalTransaction
    Private m_ReturnedFormula As ReturnedFormula
    ''' <summary>
    ''' Set only on the exchange path, when an increased-issuance record exists with differing
    ''' subcategories. It switches the header to the increase label but, unlike
    ''' IsIncreasedFormulaIssuance, does not suppress returned-to-inventory cans.
    ''' </summary>
    Private m_IsExchangeButAlsoIncrease As Boolean
    Private m_IsIncreasedFormulaIssuance As Boolean
    Private m_ReturnedSubCategory As String
    Private m_IssuedSubCategory As String
    Private m_ReturnedToInventory As String
    Private m_IssuedFromInventory As String
    Private m_VoidFoodInstruments As List(Of VoidFoodInstrument)
    Private m_IssuedFoodInstruments As List(Of IssuedFoodInstrument)

    Public Property ReturnedFormula As ReturnedFormula
        Get
            Return m_ReturnedFormula
        End Get
        Set(value As ReturnedFormula)
            m_ReturnedFormula = value
        End Set
    End Property
    Public Property IsIncreasedFormulaIssuance As Boolean
        Get
            Return m_IsIncreasedFormulaIssuance
        End Get
        Set(value As Boolean)
            m_IsIncreasedFormulaIssuance = value
        End Set
    End Property
    ''' <summary>
    ''' The increase label is shown when either the same-subcategory increase flag or the
    ''' exchange-with-increase flag is set.
    ''' </summary>
    Public ReadOnly Property IssuanceHeaderLabel As String
        Get
            If IsIncreasedFormulaIssuance = True Or m_IsExchangeButAlsoIncrease = True Then
                Return "Increased Formula Issued"
            Else
                Return "Formula Issued"
            End If
        End Get
    End Property

    ''' <summary>
    ''' This is false on the same-subcategory increase path even when a returned inventory
    ''' transaction ID is recorded, so that path never counts cans returned to inventory. It needs
    ''' m_ReturnedFormula to be loaded.
    ''' </summary>
    Public ReadOnly Property IsReturnedToInventory As Boolean
        Get
            Return m_ReturnedFormula.ReturnedInventoryTransactionID.HasValue And IsIncreasedFormulaIssuance = False
        End Get
    End Property
    Public ReadOnly Property IsIssuedFromInventory As Boolean
        Get
            Return m_ReturnedFormula.IssuedInventoryTransactionID.HasValue
        End Get
    End Property

    Public Property ReturnedSubCategory As String
        Get
            Return m_ReturnedSubCategory
        End Get
        Set(value As String)
            m_ReturnedSubCategory = value
        End Set
    End Property
    ''' <summary>
    ''' This has no setter; only Initialize fills it, from the issued instrument, the increased
    ''' subcategory or the inventory item name.
    ''' </summary>
    Public ReadOnly Property IssuedSubCategory As String
        Get
            Return m_IssuedSubCategory
        End Get
    End Property

    Public Property ReturnedToInventory As String
        Get
            Return m_ReturnedToInventory
        End Get
        Set(value As String)
            m_ReturnedToInventory = value
        End Set
    End Property

    Public Property IssuedFromInventory As String
        Get
            Return m_IssuedFromInventory
        End Get
        Set(value As String)
            m_IssuedFromInventory = value
        End Set
    End Property
    Public Property VoidFoodInstruments As List(Of VoidFoodInstrument)
        Get
            Return m_VoidFoodInstruments
        End Get
        Set(value As List(Of VoidFoodInstrument))
            m_VoidFoodInstruments = value
        End Set
    End Property
    Public Property IssuedFoodInstruments As List(Of IssuedFoodInstrument)
        Get
            Return m_IssuedFoodInstruments
        End Get
        Set(value As List(Of IssuedFoodInstrument))
            m_IssuedFoodInstruments = value
        End Set
    End Property
    ''' <summary>
    ''' These are filled at the end of Initialize as the count followed by " Cans", for example "11
    ''' Cans".
    ''' </summary>
    Public Property ReturnedCanTotal As String
    Public Property IssuedCanTotal As String
    ''' <summary>
    ''' Every property is filled here; calling Initialize again rebuilds the lists, flags and totals
    ''' from scratch.
    ''' </summary>
    Public Sub New(ByVal ReturnedFormula As JournalTransactionHistory)
        Initialize(ReturnedFormula)
    End Sub
    Public Sub Initialize(ByVal ReturnedFormulaObj As JournalTransactionHistory)
        Dim ReturnedCanNumber As Integer = 0
        Dim IssuedCanNumber As Integer = 0
        VoidFoodInstruments = New List(Of VoidFoodInstrument)()
        IssuedFoodInstruments = New List(Of IssuedFoodInstrument)()
        m_ReturnedFormula = New ReturnedFormula
        m_ReturnedFormula = ReturnedFormula.GetReturnedFormula(ReturnedFormulaObj.ActivityId)
        ' Both flags are reset before branching because IsReturnedToInventory reads
        ' IsIncreasedFormulaIssuance further down, and a repeated Initialize must not inherit the
        ' previous value.
        IsIncreasedFormulaIssuance = False
        m_IsExchangeButAlsoIncrease = False
        ' if returned by increasing an issued formula then there is no void and only issued formula
        If (m_ReturnedFormula.IncreasedFormulaIssuance IsNot Nothing) AndAlso (m_ReturnedFormula.IncreasedFormulaIssuance.OriginalFoodSubcategoryID = m_ReturnedFormula.IncreasedFormulaIssuance.NewFoodSubcategoryID) Then
            IsIncreasedFormulaIssuance = True
            If m_ReturnedFormula.EBTVoidTransactionID.HasValue Then
                ' Only a single issued instrument is turned into a row here. With zero or several,
                ' no issued row is built, and the issued total holds only inventory cans added
                ' later.
                If m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments.Count = 1 Then
                    ' The serial number and dates come from the existing instrument, but the can
                    ' count uses the new subcategory and the increased fluid ounces. LastUseDate
                    ' serves as the issue date and defaults to now.
                    Dim SerialNumber As String = m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments(0).FoodInstrument.SerialNumber.ToString()
                    Dim FDTS As Date = TormevoDate.Today()
                    If m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments(0).FoodInstrument.FirstUseDate.HasValue Then
                        FDTS = m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments(0).FoodInstrument.FirstUseDate.Value
                    End If
                    Dim IssuedDate As Date = TormevoDateTime.Now()
                    If m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments(0).FoodInstrument.LastUseDate.HasValue Then
                        IssuedDate = m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments(0).FoodInstrument.LastUseDate.Value
                    End If
                    Dim ReturnFI As IssuedFoodInstrument = New ViewModel.IssuedFoodInstrument(m_ReturnedFormula.IncreasedFormulaIssuance.NewFoodSubcategoryID, m_ReturnedFormula.IncreasedFormulaIssuance.IncreasedReconstitutedFluidOunce, SerialNumber, FDTS, IssuedDate)
                    IssuedCanNumber = IssuedCanNumber + ReturnFI.NoOfCansIssued
                    ' The header subcategory is taken from the looked-up subcategory only when it
                    ' has a non-empty description.
                    If ReturnFI.IssuedinReturnFISubcategory IsNot Nothing AndAlso Not ReturnFI.IssuedinReturnFISubcategory.Description.IsNullOrEmpty() Then
                        m_IssuedSubCategory = ReturnFI.IssuedinReturnFISubcategory.Description
                    End If
                    IssuedFoodInstruments.Add(ReturnFI)
                End If
            Else
                ' only issued formula no void
                If IsIssuedFromInventory AndAlso m_ReturnedFormula.IssuedInventoryTransactionID.HasValue Then
                    ' Without an EBT void, the only issued label available is the record's own
                    ' subcategory description.
                    m_IssuedSubCategory = m_ReturnedFormula.FoodSubCategoryDescription
                End If
            End If
        Else

            ' if returned by EBT Void or increasing an EBT void transaction

            If m_ReturnedFormula.EBTVoidTransactionID.HasValue Then
                ' When the void transaction carries its instrument, both the row and the returned
                ' subcategory come from that instrument's first detail.
                If m_ReturnedFormula.EBTVoidTransaction.FoodInstrument IsNot Nothing Then
                    Dim VFI As VoidFoodInstrument = New VoidFoodInstrument(m_ReturnedFormula.EBTVoidTransaction)
                    ' A plain assignment is enough because this is the first contribution and
                    ' ReturnedCanNumber is still zero.
                    ReturnedCanNumber = VFI.NoOfCansReturned
                    VoidFoodInstruments.Add(VFI)
                    Dim FID As FoodInstrumentDetail = m_ReturnedFormula.EBTVoidTransaction.FoodInstrument.FoodInstrumentDetails(0)
                    m_ReturnedSubCategory = FID.FoodSubCategoryDescription
                Else
                    ' The EBTVoid is fetched and attached before the row is built, because the
                    ' VoidFoodInstrument constructor reads EBTVoid.EBTVoidDetails(0) when there is
                    ' no instrument.
                    If (m_ReturnedFormula.EBTVoidTransaction IsNot Nothing AndAlso m_ReturnedFormula.EBTVoidTransaction.EBTVoidID.HasValue) Then
                        m_ReturnedFormula.EBTVoidTransaction.EBTVoid = EBTVoid.GetEBTVoidbyId(m_ReturnedFormula.EBTVoidTransaction.EBTVoidID.Value)
                    End If
                    If m_ReturnedFormula.EBTVoidTransaction.EBTVoid IsNot Nothing AndAlso m_ReturnedFormula.EBTVoidTransaction.EBTVoid.EBTVoidDetails.Count > 0 Then
                        Dim VFI As VoidFoodInstrument = New VoidFoodInstrument(m_ReturnedFormula.EBTVoidTransaction)
                        ReturnedCanNumber = VFI.NoOfCansReturned
                        VoidFoodInstruments.Add(VFI)
                        Dim EVD As EBTVoidDetail = m_ReturnedFormula.EBTVoidTransaction.EBTVoid.EBTVoidDetails(0)
                        Dim FSC As FoodSubcategory = FoodSubcategory.GetFoodSubcategory(EVD.FoodSubcategoryID)
                        m_ReturnedSubCategory = FSC.Description
                    End If
                End If
            End If

            ' Later sources override the returned subcategory. A void instrument's first detail
            ' replaces the EBT void's label, and the returned-inventory lookup below replaces
            ' both.
            If m_ReturnedFormula.ReturnedFormulaVoidFoodInstruments.Any() Then
                m_ReturnedSubCategory = m_ReturnedFormula.ReturnedFormulaVoidFoodInstruments(0).FoodInstrument.FoodInstrumentDetails(0).FoodSubCategoryDescription
            Else
                If m_ReturnedFormula.ReturnedInventoryTransactionID.HasValue Then
                    m_ReturnedSubCategory = ReturnedFormula.GetReturnedFoodSubCategoryDescription(m_ReturnedFormula.ReturnedInventoryTransactionID.Value)
                End If

            End If
            ' Each void instrument adds its cans. For example, an EBT void of 4 cans, void rows of
            ' 2 and 3, and 1 can returned to inventory give ReturnedCanTotal "10 Cans".
            For Each void As ReturnedFormulaVoidFoodInstrument In m_ReturnedFormula.ReturnedFormulaVoidFoodInstruments
                Dim VFI As VoidFoodInstrument = New VoidFoodInstrument(void)
                ReturnedCanNumber = ReturnedCanNumber + VFI.NoOfCansReturned
                VoidFoodInstruments.Add(VFI)
            Next

            If IsReturnedToInventory Then
                ' IsReturnedToInventory already requires ReturnedInventoryTransactionID.HasValue,
                ' so .Value is read only when an ID exists.
                Dim ITD As InventoryTransactionDetail = InventoryTransactionDetail.GetInventoryTransactionDetailByInventoryTransactionID(m_ReturnedFormula.ReturnedInventoryTransactionID.Value)
                m_ReturnedSubCategory = ReturnedFormula.GetReturnedFoodSubCategoryDescription(m_ReturnedFormula.ReturnedInventoryTransactionID.Value)
                ReturnedCanNumber = ReturnedCanNumber + ITD.Quantity
                m_ReturnedToInventory = ITD.Quantity.ToString() + " Cans"
            End If
            ' Each issued instrument adds its cans. The last instrument that has a first detail
            ' decides the issued subcategory.
            For Each issue As ReturnedFormulaIssuedFoodInstrument In m_ReturnedFormula.ReturnedFormulaIssuedFoodInstruments
                Dim IFI As IssuedFoodInstrument = New IssuedFoodInstrument(issue)
                IssuedCanNumber = IssuedCanNumber + IFI.NoOfCansIssued
                If issue.FoodInstrument IsNot Nothing Then
                    If issue.FoodInstrument.FoodInstrumentDetails(0) IsNot Nothing Then
                        m_IssuedSubCategory = issue.FoodInstrument.FoodInstrumentDetails(0).FoodSubCategoryDescription
                    End If
                End If
                IssuedFoodInstruments.Add(IFI)
            Next
            ' On this path a non-null IncreasedFormulaIssuance means its original and new
            ' subcategories differ, so the exchange also counts as an increase for the header.
            m_IsExchangeButAlsoIncrease = (m_ReturnedFormula.IncreasedFormulaIssuance IsNot Nothing)
        End If

        ' This runs after either path, so inventory cans are added on top of any issued-instrument
        ' cans.
        If IsIssuedFromInventory Then
            Dim ITD As InventoryTransactionDetail = InventoryTransactionDetail.GetInventoryTransactionDetailByInventoryTransactionID(m_ReturnedFormula.IssuedInventoryTransactionID.Value)
            ' The inventory item's name is used only as a fallback, when no subcategory label was
            ' found earlier and the item ID is positive.
            If String.IsNullOrEmpty(m_IssuedSubCategory) Then
                If ITD.ItemID > 0 Then
                    m_IssuedSubCategory = (Model.Item.GetItem(ITD.ItemID)).Name
                End If
            End If
            ' Adds to the count from issued benefits. For example, 8 cans on
            ' benefits plus 3 from inventory shows "11 Cans".
            IssuedCanNumber = IssuedCanNumber + ITD.Quantity
            m_IssuedFromInventory = ITD.Quantity.ToString() + " Cans"
        End If

        ' Zero counts still produce "0 Cans" rather than an empty string.
        ReturnedCanTotal = ReturnedCanNumber.ToString() + " Cans"
        IssuedCanTotal = IssuedCanNumber.ToString() + " Cans"
    End Sub

End Class


''' <summary>
''' One voided instrument row, holding a "#"-prefixed serial number and the number of cans it
''' returns.
''' </summary>
Public Class VoidFoodInstrument
    Public Property SerialNumber As String
    Public Property NoOfCansReturned As Integer
    Public Property NoOfCansReturnedString As String
    ''' <summary>
    ''' The first detail's quantity is converted through that detail's own subcategory, so an
    ''' instrument needs at least one detail.
    ''' </summary>
    Public Sub New(ByVal ReturnedFormulaVoidFoodInstrumentObj As ReturnedFormulaVoidFoodInstrument)
        SerialNumber = "#" + ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.SerialNumber.ToString()
        Dim QuantityinOZ As Decimal = ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.FoodInstrumentDetails(0).Quantity
        ' A missing first-use date falls back to today, and a missing issued date falls back to
        ' the current time, before conversion.
        Dim FDTS As Date = TormevoDate.Today()
        If ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.FirstUseDate.HasValue Then
            FDTS = ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.FirstUseDate.Value
        End If
        Dim associatedDate As Date = TormevoDateTime.Now()
        If ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.IssuedDate.HasValue Then
            associatedDate = ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.IssuedDate.Value
        End If
        NoOfCansReturned = ReturnedFormulaVoidFoodInstrumentObj.FoodInstrument.FoodInstrumentDetails(0).FoodSubcategory.ConvertToCans(QuantityinOZ, FDTS, associatedDate)
        NoOfCansReturnedString = NoOfCansReturned.ToString + " Cans"
    End Sub
    ''' <summary>
    ''' There are two sources: the void transaction's instrument when present, and otherwise the
    ''' attached EBTVoid record and its first detail.
    ''' </summary>
    Public Sub New(ByVal EbtVoidTransaction As EBTVoidTransaction)
        If EbtVoidTransaction.FoodInstrument IsNot Nothing Then
            Dim FID As FoodInstrumentDetail = EbtVoidTransaction.FoodInstrument.FoodInstrumentDetails(0)
            Dim FDTS As Date = TormevoDate.Today
            If EbtVoidTransaction.FoodInstrument.FirstUseDate.HasValue Then
                FDTS = EbtVoidTransaction.FoodInstrument.FirstUseDate.Value
            End If
            Dim asociatedDate As Date = TormevoDateTime.Now
            If EbtVoidTransaction.FoodInstrument.IssuedDate.HasValue Then
                asociatedDate = EbtVoidTransaction.FoodInstrument.IssuedDate.Value
            End If
            ' The count comes from the detail's QuantityString with the same defaulted dates, not
            ' from ConvertToCans.
            NoOfCansReturned = FID.QuantityString(FDTS, asociatedDate)
            SerialNumber = "#" + EbtVoidTransaction.FoodInstrument.SerialNumber.ToString()
        Else
            ' This requires EBTVoid to be loaded with at least one detail; Initialize attaches it
            ' before calling this constructor.
            Dim EBTDetails As EBTVoidDetail = EbtVoidTransaction.EBTVoid.EBTVoidDetails(0)
            Dim FSC As FoodSubcategory = FoodSubcategory.GetFoodSubcategory(EBTDetails.FoodSubcategoryID)
            SerialNumber = "#" + EbtVoidTransaction.SerialNumber.ToString()
            ' The conversion uses the EBTVoid's own first-use date and print date instead of
            ' instrument dates.
            NoOfCansReturned = FSC.ConvertToCans(EBTDetails.Quantity, EbtVoidTransaction.EBTVoid.FirstUseDate, EbtVoidTransaction.EBTVoid.PrintDate())
        End If
        NoOfCansReturnedString = NoOfCansReturned.ToString + " Cans"
    End Sub


End Class


''' <summary>
''' One issued instrument row, holding a "#"-prefixed serial number, its can count and, for
''' increases, the subcategory used.
''' </summary>
Public Class IssuedFoodInstrument
    Public Property SerialNumber As String
    Public Property NoOfCansIssued As Integer
    Public Property NoOfCansIssuedString As String
    ''' <summary>
    ''' Only the second constructor sets this; Initialize reads its description for the issued
    ''' subcategory label.
    ''' </summary>
    Public Property IssuedinReturnFISubcategory As Model.FoodSubcategory
    Public Sub New(ByVal ReturnedFormulaIssuedFoodInstrumentObj As ReturnedFormulaIssuedFoodInstrument)
        SerialNumber = "#" + ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.SerialNumber.ToString()
        Dim QuantityinOZ As Decimal = ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.FoodInstrumentDetails(0).Quantity
        Dim FDTS As Date = TormevoDate.Today()
        If ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.FirstUseDate.HasValue Then
            FDTS = ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.FirstUseDate.Value
        End If

        Dim associatedDate As Date = TormevoDateTime.Now()
        If ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.IssuedDate.HasValue Then
            associatedDate = ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.IssuedDate.Value
        End If
        NoOfCansIssued = ReturnedFormulaIssuedFoodInstrumentObj.FoodInstrument.FoodInstrumentDetails(0).FoodSubcategory.ConvertToCans(QuantityinOZ, FDTS, associatedDate)
        NoOfCansIssuedString = NoOfCansIssued.ToString + " Cans"
    End Sub
    ''' <summary>
    ''' Builds a row from raw values. The subcategory is looked up by ID and kept, and the quantity
    ''' is converted to cans with the given dates.
    ''' </summary>
    Public Sub New(ByVal NewlyIssuedSubcatID As Integer, ByVal IssuedQuantity As Decimal, ByVal SerialNumberString As String, ByVal FDTS As Date, ByVal IssuedDate As Date)
        SerialNumber = "#" + SerialNumberString
        IssuedinReturnFISubcategory = FoodSubcategory.GetFoodSubcategory(NewlyIssuedSubcatID)
        NoOfCansIssued = IssuedinReturnFISubcategory.ConvertToCans(IssuedQuantity, FDTS, IssuedDate)
        NoOfCansIssuedString = NoOfCansIssued.ToString + " Cans"
    End Sub
End Class
