Imports System.Windows.Input
Imports Tormevo.Model

Public Class EBTOverridePaymentDetail
    Inherits ViewModelBase

    Private m_ShowPopup As Boolean

    Private m_IsPopupResultValid As Boolean
    Private m_EBTRedemptionOverride As Model.EBTRedemptionOverride
    Private m_EBTRedemptionTransactionDetail As Model.EBTRedemptionTransactionDetail
    Private m_EBTRedemptionTransaction As Model.EBTRedemptionTransaction
    Private m_AvgPrice As Decimal
    Private m_MaxPrice As Decimal

    ''' <summary>
    ''' Loads nothing and leaves every model field unset. The record properties below need the
    ''' fields that only the other constructor fills.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Takes the override of one payment line and loads its transaction detail, its transaction and
    ''' its peer-group price statistics once, up front.
    ''' </summary>
    Public Sub New(EBTRedemptionOverride As Model.EBTRedemptionOverride)
        Me.HelpLink = Help.Override_Transaction_Details

        ' Each lookup uses an ID from the previous result, so this order is required: override,
        ' then detail, then transaction.
        m_EBTRedemptionOverride = EBTRedemptionOverride
        m_EBTRedemptionTransactionDetail = Model.EBTRedemptionTransactionDetail.GetEBTRedemptionTransactionDetail(m_EBTRedemptionOverride.EBTRedemptionTransactionDetailID)
        m_EBTRedemptionTransaction = Model.EBTRedemptionTransaction.GetEBTRedemptionTransactionByID(m_EBTRedemptionTransactionDetail.EBTRedemptionTransactionID)

        ' Statistics are keyed by product, peer group and transaction date and time, so the prices
        ' shown are the ones in force for that transaction.
        Dim MaxPrice As Model.NTEStats = Model.NTEStats.GetNteStats(m_EBTRedemptionTransactionDetail.UPCID, m_EBTRedemptionTransaction.PeerGroupID, m_EBTRedemptionTransaction.EBTTransactionDateTime)
        ' When no statistics exist, both prices stay at 0. The price properties below then return
        ' Nothing.
        If (MaxPrice IsNot Nothing) Then
            m_MaxPrice = MaxPrice.MaximumPrice
            m_AvgPrice = MaxPrice.MeanPrice
        End If
    End Sub

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    ''' <summary>
    ''' IsPopupResultValid
    ''' get and set whether the pop up result is valid
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Public Property IsPopupResultValid As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(value As Boolean)
            m_IsPopupResultValid = value
            RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property

    ''' <summary>
    ''' FoodCategory
    ''' gets the food category for the record
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property FoodCategory As String
        Get
            If (m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing) Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.FoodCategory.Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' FoodSubCategory
    ''' Gets the food subcategory for the record
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property FoodSubcategory As String
        Get
            If (m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing) Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets the product for the record
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property UPC As String
        Get
            ' A UPCID of 0 means no product, so no lookup is made.
            If (m_EBTRedemptionTransactionDetail.UPCID <> 0) Then
                Return Model.UPC.GetUpc(m_EBTRedemptionTransactionDetail.UPCID).Description
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' FirstUseDate
    ''' Date of the first use date for the transaction
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    Public ReadOnly Property FirstUseDate As DateTime
        Get
            If (m_EBTRedemptionTransaction.FirstUseDate.HasValue) Then
                Return m_EBTRedemptionTransaction.FirstUseDate.Value
            Else
                ' Nothing assigned to a DateTime is DateTime.MinValue, not a null, so a missing
                ' date shows as that value.
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' LastUseDate
    ''' Date of the last use for the transaction
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    Public ReadOnly Property LastUseDate As DateTime
        Get
            If (m_EBTRedemptionTransaction.LastUseDate.HasValue) Then
                Return m_EBTRedemptionTransaction.LastUseDate.Value
            Else
                ' Gives DateTime.MinValue when there is no last use date, as with FirstUseDate.
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' PaidAmount
    ''' WIC's paid amount for the transaction detail
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property PaidAmount As String
        Get
            ' The "C" format follows the current culture; for example, 3.5 shows as "$3.50" under
            ' en-US.
            Return String.Format("{0:C}", m_EBTRedemptionTransactionDetail.PaidAmount)
        End Get
    End Property

    ''' <summary>
    ''' ClaimedAmount
    ''' market's claimed amount for the transaction detail
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property ClaimedAmount As String
        Get
            Return String.Format("{0:C}", m_EBTRedemptionTransactionDetail.RequestedPurchaseAmount)
        End Get
    End Property

    ''' <summary>
    ''' PaidQuantity
    ''' WIC paid quantity for the transaction detail
    ''' </summary>
    ''' <value>decimal</value>
    ''' <returns>decimal</returns>
    Public ReadOnly Property PaidQuantity As Decimal
        Get
            Return m_EBTRedemptionTransactionDetail.PaidQuantity
        End Get
    End Property

    ''' <summary>
    ''' BenefitUoM
    ''' Benefit Unit of Measurement for the transaction detail
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property BenefitUoM As String
        Get
            If (m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing) Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.GetUnitOfMeasureByCategoryCode
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' PaidDate
    ''' Paid date for the transaction
    ''' </summary>
    ''' <value>Nullable(Of DateTime)</value>
    ''' <returns>Nullable(Of DateTime)</returns>
    Public ReadOnly Property PaidDate As Nullable(Of DateTime)
        Get
            ' This is the only transaction-level property here that allows a missing transaction;
            ' it passes the nullable paid date through.
            If (m_EBTRedemptionTransaction IsNot Nothing) Then
                Return m_EBTRedemptionTransaction.PaidDate
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Disposition
    ''' get the first transaction type for the selected vendor transction
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property Disposition As String
        Get
            If (m_EBTRedemptionTransaction IsNot Nothing) Then
                ' FirstOrDefault gives Nothing when the transaction type ID is not in the
                ' configured list, and the disposition is then Nothing.
                Return (Configuration.Current.EBTRedemptionTransactionTypes.Where(Function(x) x.ID = m_EBTRedemptionTransaction.ctEBTRedemptionTransactionTypeID)).FirstOrDefault?.Name
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' VendorWICID
    ''' vendor wic id for the selected vendor transaction
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property VendorWICID As String
        Get
            ' The vendor WIC record is looked up again on every read.
            Dim VendorWic = Model.Vendor.GetVendorWIC(m_EBTRedemptionTransaction.VendorID, Nothing, Nothing)
            If (VendorWic IsNot Nothing) Then
                Return VendorWic.VendorWICId
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' VendorName
    ''' Gets the vendor name of the transaction
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property VendorName As String
        Get
            Return m_EBTRedemptionTransaction.Vendorname
        End Get
    End Property

    ''' <summary>
    ''' PeerGroupName
    ''' Gets the name of the peer group for the transaction
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property PeerGroupName As String
        Get
            Return m_EBTRedemptionTransaction.PeerGroupName
        End Get
    End Property

    ''' <summary>
    ''' PeerGroupAveragePrice
    ''' Format string mean price
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property PeerGroupAveragePrice As String
        Get
            ' An average of 0 means no statistics were found. It shows as blank rather than
            ' "$0.00".
            If (m_AvgPrice > 0) Then
                Return String.Format("{0:C}", m_AvgPrice)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' PeerGroupMaximumPrice
    ''' Format string maximum price
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property PeerGroupMaximumPrice As String
        Get
            ' A maximum of 0 likewise shows as blank.
            If (m_MaxPrice > 0) Then
                Return String.Format("{0:C}", m_MaxPrice)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets the reason for changes in the redemption transaction level
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public ReadOnly Property OverridePaymentReason As String
        Get
            ' Expects the override reason ID to be in the configured list of override payment
            ' reasons.
            Return (Configuration.Current.FIOverridePaymentReasons.Where(Function(x) x.ID = m_EBTRedemptionOverride.FIOverridePaymentReasonID)).FirstOrDefault.Name
        End Get
    End Property

    ''' <summary>
    ''' BPCancelCommand
    ''' Command for close the Override Value pop up
    ''' </summary>
    ''' <value>ICommand</value>
    ''' <returns>ICommand</returns>
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            ' A new command is created on every read.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    ''' <summary>
    ''' OnCancel
    ''' Command for close the Override Value pop up
    ''' </summary>
    ''' <param name="NavigateTo">Object</param>
    Private Sub OnCancel(NavigateTo As Object)
        ' Clearing ShowPopup raises the ShowPopup change notification. No other state is reset.
        ShowPopup = False
    End Sub

End Class
