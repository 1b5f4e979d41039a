' Shows one EBT redemption detail line as read-only display text for a popup, and lets the user
' either go on to a payment override confirmation or dismiss the popup. The constructor stores the
' detail and the peer-group average and maximum prices, then loads the parent transaction by the
' detail's transaction ID. Nearly every property reads from those two objects, and the family is
' fetched lazily on first use. The Override command hides the popup and publishes a navigation
' event carrying a confirmation view model built from the same detail; Cancel only hides the
' popup.
Imports Tormevo.Clinic.ViewModel.Events
Imports Tormevo.Model
Imports Tormevo.Model.Lookup


Public Class FoodItemInformationOverrideTool
    Inherits ViewModelBase

#Region " Structure "


#End Region
#Region " Member Variables "

    Private m_ShowPopup As Boolean
    Private m_IsPopupResultValid As Boolean
    Private m_Family As Family
    Private m_EBTRedemptionTransactionDetail As EBTRedemptionTransactionDetail
    Private m_EBTRedemptionTransaction As EBTRedemptionTransaction
    Private m_AvgPrice As Decimal
    Private m_MaxPrice As Decimal
#End Region
#Region " Constructors "

    ''' <summary>
    ''' Leaves the detail and transaction unset, so the getters that read them assume the other
    ''' constructor was used.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The detail must not be Nothing, because its EBTRedemptionTransactionID is read to load the
    ''' transaction. A missing price becomes 0, which the peer-group price properties treat as no
    ''' price and show as Nothing.
    ''' </summary>
    Public Sub New(ByVal EBTRedemptionTrasactionDetail As EBTRedemptionTransactionDetail, ByVal AvgPrice As Decimal?, ByVal MaxPrice As Decimal?)
        HelpLink = Help.Food_Item_Details
        m_EBTRedemptionTransactionDetail = EBTRedemptionTrasactionDetail
        If AvgPrice.HasValue Then
            m_AvgPrice = AvgPrice.Value
        Else
            m_AvgPrice = 0
        End If
        If MaxPrice.HasValue Then
            m_MaxPrice = MaxPrice.Value
        Else
            m_MaxPrice = 0
        End If

        m_EBTRedemptionTransaction = EBTRedemptionTransaction.GetEBTRedemptionTransactionByID(m_EBTRedemptionTransactionDetail.EBTRedemptionTransactionID)

    End Sub

#End Region
#Region " Properties "

    ''' <summary>
    ''' Raises PropertyChanged so a bound view can open or close the popup; both commands set it to
    ''' False.
    ''' </summary>
    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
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
    ''' Loads the family only when the transaction carries a FamilyID, then caches it in m_Family
    ''' for later reads. Without a FamilyID it returns Nothing, and if the lookup returns Nothing
    ''' the fetch is tried again on the next read.
    ''' </summary>
    Private Property Family As Family
        Get
            If m_Family Is Nothing And m_EBTRedemptionTransaction.FamilyID.HasValue = True Then
                m_Family = Family.GetFamily(m_EBTRedemptionTransaction.FamilyID.Value)
            End If
            Return m_Family
        End Get
        Set(value As Family)
            m_Family = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the family's WicId rather than the numeric family key; vbNullString yields Nothing
    ''' when there is no family.
    ''' </summary>
    Public ReadOnly Property FamilyID As String
        Get
            If Family IsNot Nothing Then
                Return Family.WicId
            End If

            Return vbNullString
        End Get
    End Property

    ''' <summary>
    ''' Uses only the first parent or guardian, and returns an empty string when the transaction has
    ''' no family.
    ''' </summary>
    Public ReadOnly Property FamilyParentGuardianName As String
        Get
            If m_EBTRedemptionTransaction.FamilyID.HasValue = True Then
                If Family IsNot Nothing Then
                    Return Family.GetParentGuardianCareTaker(Family.ParentGuardian1ID).FullName
                End If
                Return String.Empty
            End If
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The category is reached through the subcategory, so both category and subcategory show
    ''' Nothing when the detail has no benefit subcategory.
    ''' </summary>
    Public ReadOnly Property FoodCategory As String
        Get
            If m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.FoodCategory.Description
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property FoodSubcategory As String
        Get
            If m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.Description
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property UPC As String
        Get
            ' A UPCID of 0 means no UPC; any other value looks up the description again on every
            ' read.
            If m_EBTRedemptionTransactionDetail.UPCID <> 0 Then
                Return Tormevo.Model.UPC.GetUpc(m_EBTRedemptionTransactionDetail.UPCID, Nothing).Description
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Date.MinValue marks a missing date here, unlike PaidDate, which stays nullable.
    ''' </summary>
    Public ReadOnly Property FirstUseDate As Date
        Get
            If m_EBTRedemptionTransaction.FirstUseDate.HasValue = True Then
                Return m_EBTRedemptionTransaction.FirstUseDate.Value
            End If
            Return Date.MinValue
        End Get
    End Property

    Public ReadOnly Property LastUseDate As Date
        Get
            If m_EBTRedemptionTransaction.LastUseDate.HasValue = True Then
                Return m_EBTRedemptionTransaction.LastUseDate.Value
            End If
            Return Date.MinValue
        End Get
    End Property

    Public ReadOnly Property PaidAmount As String
        Get
            ' "{0:C}" formats with the current culture's currency, e.g. 3.5 shows as "$3.50" under
            ' en-US.
            Return String.Format("{0:C}", m_EBTRedemptionTransactionDetail.PaidAmount)

        End Get
    End Property
    Public ReadOnly Property ClaimedAmount As String
        Get
            Return String.Format("{0:C}", m_EBTRedemptionTransactionDetail.RequestedPurchaseAmount)
        End Get
    End Property

    Public ReadOnly Property PaidQuantity As Decimal
        Get
            Return m_EBTRedemptionTransactionDetail.PaidQuantity
        End Get
    End Property

    Public ReadOnly Property BenefitUoM As String
        Get
            ' Both the subcategory and its UnitOfMeasure must be present before the unit text is
            ' looked up by category code.
            If m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory IsNot Nothing AndAlso m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.UnitOfMeasure IsNot Nothing Then
                Return m_EBTRedemptionTransactionDetail.BenefitFoodSubcategory.GetUnitOfMeasureByCategoryCode
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property PaidDate As Date?
        Get
            If m_EBTRedemptionTransaction IsNot Nothing Then
                Return m_EBTRedemptionTransaction.PaidDate
            End If
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Disposition As String
        Get
            If m_EBTRedemptionTransaction IsNot Nothing Then
                ' Matches the transaction's type ID against the configured transaction types; with
                ' no match the disposition is Nothing.
                Dim _transactiontype = Configuration.Current.EBTRedemptionTransactionTypes.Where(Function(x) x.ID = m_EBTRedemptionTransaction.ctEBTRedemptionTransactionTypeID).FirstOrDefault
                If _transactiontype IsNot Nothing Then
                    Return _transactiontype.Name
                End If

            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property VendorWICID As String
        Get
            ' Queries the vendor's WIC record on every read, passing Nothing for the two remaining
            ' arguments.
            Dim _vendorwic As VendorWICIdHistory = Model.Vendor.GetVendorWIC(m_EBTRedemptionTransaction.VendorID, Nothing, Nothing)
            If _vendorwic IsNot Nothing Then
                Return _vendorwic.VendorWICId
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property VendorName As String
        Get
            Return m_EBTRedemptionTransaction.Vendorname
        End Get
    End Property

    Public ReadOnly Property PeerGroupName As String
        Get
            Return m_EBTRedemptionTransaction.PeerGroupName
        End Get
    End Property
    Public ReadOnly Property PeerGroupAveragePrice As String
        Get
            ' Only a positive price is shown. For example, an AvgPrice passed as Nothing is stored
            ' as 0, so nothing is displayed; a real price of 0 is hidden the same way.
            If m_AvgPrice > 0 Then
                Return String.Format("{0:C}", m_AvgPrice)
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property PeerGroupMaximumPrice As String
        Get
            If m_MaxPrice > 0 Then
                Return String.Format("{0:C}", m_MaxPrice)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property BenefitReason As String
        Get
            If m_EBTRedemptionTransaction IsNot Nothing Then

                ' A rejection reason ID of 0 means no reason. A non-zero ID that matches no
                ' configured reason also gives an empty string.
                If m_EBTRedemptionTransaction.lkEBTRejectionReasonID <> 0 Then
                    Dim _rejectionreason As EBTRejectionReason = Configuration.Current.EBTRejectionReasons.Where(Function(_r) _r.ID = m_EBTRedemptionTransaction.lkEBTRejectionReasonID).FirstOrDefault
                    If _rejectionreason Is Nothing Then
                        Return ""
                    Else
                        Return _rejectionreason.Name
                    End If
                Else
                    Return String.Empty
                End If
            End If
            Return String.Empty

        End Get
    End Property

    Public ReadOnly Property UniqueTransactionID As String
        Get
            If m_EBTRedemptionTransaction IsNot Nothing Then
                Return m_EBTRedemptionTransaction.EBTUniqueTransactionID
            End If
            Return String.Empty
        End Get

    End Property

#End Region
#Region " Commands "
    ''' <summary>
    ''' Each read builds a new RelayCommand with no CanExecute, so the command is always enabled.
    ''' </summary>
    Public ReadOnly Property OverrideCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnOverride)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand() As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

#End Region
#Region " Methods "

    Private Sub OnOverride(ByVal Obj As Object)
        ' Closes the popup before navigating, so it does not stay open over the confirmation view.
        ShowPopup = False
        Dim _target As New EBTPaymentOverrideConfirmation(m_EBTRedemptionTransactionDetail)
        ' The view name string and the new view model travel together in the payload, and
        ' whichever subscriber handles NavigationManagerNavigateEvent carries out the navigation.
        EventAggregatorservice.EventService.GetEvent(Of NavigationManagerNavigateEvent).Publish(New NavMgrNavigationPayload With {.View = "EBTPaymentOverrideConfirmation", .ViewModel = _target})

    End Sub


    Private Sub OnCancel(ByVal obj As Object)
        ' Only hides the popup; IsPopupResultValid and the transaction are left unchanged.
        ShowPopup = False
    End Sub

#End Region

End Class
