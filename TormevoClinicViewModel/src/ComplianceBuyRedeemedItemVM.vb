' Holds one compliance-buy redemption record as a bindable view model. It is filled either from a
' ComplianceBuyDetail (the food instrument path) or from a ComplianceBuyEBTRedemptionTransaction
' (the EBT path), and two widening CType operators turn it back into either model. Each
' constructor passes its model to a CopyValuesFrom overload, which copies the header fields, then
' the nested FoodInstrument or EBTRedemptionTransaction, then wraps each detail row in a
' ComplianceBuyRedeemedItemDetailVM held in Items. Every setter stores the value and calls
' ProcessPropertyChanged only when the value differs. The receipt total is kept twice: the loaded
' original, and a working value that ComputeValues rebuilds from item costs and ResetValues
' restores.
Imports Tormevo.Model
Public Class ComplianceBuyRedeemedItemVM
    Inherits ViewModelBase

#Region " Private Members "
    ''' <summary>
    ''' View-only selection state. No CopyValuesFrom or CopyValuesTo overload reads or writes it, so
    ''' conversions to a model drop it.
    ''' </summary>
    Private m_IsSelected As Boolean
    ''' <summary>
    ''' No copy method in this class sets this field, so it stays Nothing unless a caller assigns
    ''' ComplianceBuyID.
    ''' </summary>
    Private m_ComplianceBuyID As Integer?
    Private m_AcquiringInstitutionId As String
    Private m_ClinicID As Integer?
    Private m_CommentThreadID As Integer?
    Private m_CreatedByAppUserID As Integer
    Private m_CreatedDate As DateTime
    Private m_ctEBTRedemptionTransactionTypeID As Integer?
    Private m_ctFICreationStatusID As Integer?
    Private m_DiscountAmount As Decimal?
    Private m_EBTCardInventoryItemID As Integer?
    Private m_EBTRedemptionTransactionID As Integer?
    Private m_EBTTransactionDateTime As DateTime?
    Private m_EBTUniqueTransactionID As String
    Private m_ExpirationDate As DateTime?
    Private m_FamilyID As Integer?
    Private m_FamilyWicID As String
    Private m_FirstUseDate As DateTime?
    Private m_FoodInstrumentID As Integer?
    Private m_FoodInstrumentTypeID As Integer?
    Private m_ForwardingInstitutionId As String
    Private m_ID As Integer?
    Private m_IndividualID As Integer?
    Private m_IsDebit As Boolean?
    Private m_IsExcludedFromNTE As Boolean
    Private m_IsReconciled As Boolean
    Private m_IsSenttoBank As Boolean?
    Private m_IssuedDate As DateTime?
    Private m_LastModifiedByAppUserID As Integer
    Private m_LastModifiedDate As DateTime
    Private m_LastUseDate As DateTime?
    Private m_lkEBTRejectionReasonID As Integer?
    Private m_ManualTemplateID As Integer?
    Private m_MockParticipantID As Integer?
    ''' <summary>
    ''' Participant object attached by CopyValuesFrom(MockParticipant). It is separate from
    ''' m_MockParticipantID: the ID comes from the model and is only the key used to look this
    ''' object up.
    ''' </summary>
    Private m_MockParticipant As MockParticipant
    Private m_ObligationAmount As Decimal?
    Private m_PaidAmount As Decimal?
    ''' <summary>
    ''' Receipt total as loaded from the model. ComputeValues never changes it, so ResetValues can
    ''' always copy it back into m_ReceiptTotalAmount.
    ''' </summary>
    Private m_OriginalReceiptTotalAmount As Decimal?
    ''' <summary>
    ''' Working receipt total. ComputeValues and ResetValues write this field directly, not through
    ''' the property setter, and then raise the notification themselves.
    ''' </summary>
    Private m_ReceiptTotalAmount As Decimal?
    Private m_PaidDate As DateTime?
    Private m_ParticipationMonth As ParticipationMonth
    Private m_ParticipationMonthID As Integer?
    Private m_PeerGroupID As Integer?
    Private m_PeerGroupName As String
    Private m_PresentmentAmount As Decimal?
    Private m_PrintedBy As String
    Private m_PrintDate As DateTime?
    ''' <summary>
    ''' Public fields that CopyValuesFrom(FoodInstrument) writes directly, so changes to m_FirstName
    ''' and m_LastName raise no property-change notification, unlike every property in this class.
    ''' </summary>
    Public m_FirstName As String
    Public m_LastName As String
    Private m_PrintName As String
    Private m_ReceivingInstitutionId As String
    Private m_RequestedAmount As Decimal?
    Private m_SerialNumber As Decimal?
    Private m_SignatureID As Integer?
    Private m_StateAgencyID As Integer?
    Private m_TotalNTEAdjustment As Decimal?
    Private m_VendorCardTerminalId As String
    Private m_VendorID As Integer?
    Private m_VendorName As String
    Private m_VendorTransactionDateTime As DateTime?
    Private m_VendorWicId As String

    ''' <summary>
    ''' Stays Nothing until Items is first read or a copy method assigns a list. The Items getter
    ''' creates it on demand.
    ''' </summary>
    Private m_Items As List(Of ComplianceBuyRedeemedItemDetailVM)
#End Region


    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="model">source Compliance from which to copy property values.</param>
    Public Sub New(ByVal model As Model.ComplianceBuyDetail)
        ' The CopyValuesFrom overload is chosen by the static parameter type. A Nothing model
        ' leaves every property at its default, because that overload returns at once.
        Me.New()
        CopyValuesFrom(model)
    End Sub

    ''' <summary>
    ''' The EBT path fills the institution, transaction, rejection and terminal fields. The
    ''' ComplianceBuyDetail path leaves those at their defaults, and in return this path leaves
    ''' instrument-only fields such as ObligationAmount and PrintDate unset.
    ''' </summary>
    Public Sub New(ByVal model As Model.ComplianceBuyEBTRedemptionTransaction)
        Me.New()
        CopyValuesFrom(model)
    End Sub

#Region " Public Properties "
    Public Property IsSelected As Boolean
        Get
            Return m_IsSelected
        End Get
        Set(value As Boolean)

            ' Object.Equals compares the boxed Booleans by value, so setting the current value
            ' again raises no notification. Every setter below uses the same compare-then-notify
            ' pattern.
            If Not Object.Equals(m_IsSelected, value) Then
                m_IsSelected = value
                ProcessPropertyChanged(False, "IsSelected")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the ComplianceBuyID value.
    ''' </summary>
    ''' <value>
    ''' The ComplianceBuyID of the Compliance
    ''' </value>
    Public Property ComplianceBuyID As Integer?
        Get
            Return m_ComplianceBuyID
        End Get
        Set(value As Integer?)
            ' For Integer? values, Object.Equals treats two Nothing values as equal and Nothing
            ' against a number as different. So clearing a set value notifies once, and clearing
            ' it again does not.
            If Not Object.Equals(m_ComplianceBuyID, value) Then
                m_ComplianceBuyID = value
                ProcessPropertyChanged(False, "ComplianceBuyID")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only by the EBT transaction copy. Object.Equals on strings compares content by ordinal,
    ''' case-sensitive rules, so "ab" and "AB" count as a change, and Nothing and String.Empty count
    ''' as different values.
    ''' </summary>
    Public Property AcquiringInstitutionId As String
        Get
            Return m_AcquiringInstitutionId
        End Get
        Set(value As String)
            If Not Object.Equals(m_AcquiringInstitutionId, value) Then
                m_AcquiringInstitutionId = value
                ProcessPropertyChanged(False, "AcquiringInstitutionId")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clinic where transaction occured.
    ''' </summary>
    Public Property ClinicID As Integer?
        Get
            Return m_ClinicID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_ClinicID, value) Then
                m_ClinicID = value
                ProcessPropertyChanged(False, "ClinicID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Set only from the FoodInstrument on the ComplianceBuyDetail path.
    ''' </summary>
    Public Property CommentThreadID As Integer?
        Get
            Return m_CommentThreadID
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_CommentThreadID, value) Then
                m_CommentThreadID = value
                ProcessPropertyChanged(False, "CommentThreadID")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the Created by AppUser ID value.
    ''' </summary>
    ''' <value>
    ''' The id value of the app user. Typically this is the employee
    ''' of the clinic.
    ''' </value>
    Public Property CreatedByAppUserID As Integer
        Get
            Return m_CreatedByAppUserID
        End Get
        Set(value As Integer)

            If Not Object.Equals(m_CreatedByAppUserID, value) Then
                m_CreatedByAppUserID = value
                ProcessPropertyChanged(False, "CreatedByAppUserID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the created date value.
    ''' </summary>
    ''' <value>
    ''' The created date value represents the 
    ''' date and time that the record was 
    ''' first created.
    ''' </value>
    Public Property CreatedDate As DateTime
        Get
            Return m_CreatedDate
        End Get
        Set(value As DateTime)

            If Not Object.Equals(m_CreatedDate, value) Then
                m_CreatedDate = value
                ProcessPropertyChanged(False, "CreatedDate")
            End If

        End Set
    End Property


    ''' <summary>
    ''' Set only from the EBT transaction. The food instrument path leaves it Nothing.
    ''' </summary>
    Public Property ctEBTRedemptionTransactionTypeID As Integer?
        Get
            Return m_ctEBTRedemptionTransactionTypeID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_ctEBTRedemptionTransactionTypeID, value) Then
                m_ctEBTRedemptionTransactionTypeID = value
                ProcessPropertyChanged(False, "ctEBTRedemptionTransactionTypeID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Set only from the FoodInstrument. The EBT path leaves it Nothing.
    ''' </summary>
    Public Property ctFICreationStatusID As Integer?
        Get
            Return m_ctFICreationStatusID
        End Get
        Set(value As Integer?)
            If Not Object.Equals(m_ctFICreationStatusID, value) Then
                m_ctFICreationStatusID = value
                ProcessPropertyChanged(False, "ctFICreationStatusID")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Copied only on the EBT path. ComputeValues does not use it: the receipt total is summed from
    ''' item costs alone.
    ''' </summary>
    Public Property DiscountAmount As Decimal?
        Get
            Return m_DiscountAmount
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_DiscountAmount, value) Then
                m_DiscountAmount = value
                ProcessPropertyChanged(False, "DiscountAmount")
            End If

        End Set
    End Property
    Public Property EBTCardInventoryItemID As Integer?
        Get
            Return m_EBTCardInventoryItemID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_EBTCardInventoryItemID, value) Then
                m_EBTCardInventoryItemID = value
                ProcessPropertyChanged(False, "EBTCardInventoryItemID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Receives the nested EBTRedemptionTransaction's own ID.
    ''' CopyValuesTo(ComplianceBuyEBTRedemptionTransaction) sends it back with Nothing turned into
    ''' 0.
    ''' </summary>
    Public Property EBTRedemptionTransactionID As Integer?
        Get
            Return m_EBTRedemptionTransactionID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_EBTRedemptionTransactionID, value) Then
                m_EBTRedemptionTransactionID = value
                ProcessPropertyChanged(False, "EBTRedemptionTransactionID")
            End If

        End Set
    End Property
    Public Property EBTTransactionDateTime As DateTime?
        Get
            Return m_EBTTransactionDateTime
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_EBTTransactionDateTime, value) Then
                m_EBTTransactionDateTime = value
                ProcessPropertyChanged(False, "EBTTransactionDateTime")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Set only from the EBT transaction, as a string compared by content in the setter.
    ''' </summary>
    Public Property EBTUniqueTransactionID As String
        Get
            Return m_EBTUniqueTransactionID
        End Get
        Set(value As String)

            If Not Object.Equals(m_EBTUniqueTransactionID, value) Then
                m_EBTUniqueTransactionID = value
                ProcessPropertyChanged(False, "EBTUniqueTransactionID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the expiration date value.
    ''' </summary>
    ''' <value>
    ''' The date that represents the date the 
    ''' compliance will expire.
    ''' </value>
    ''' <remarks>
    ''' This date is based on the lookup table ParticipationMonthID of compliance
    ''' </remarks>
    Public Property ExpirationDate As DateTime?
        Get
            Return m_ExpirationDate
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_ExpirationDate, value) Then
                m_ExpirationDate = value
                ProcessPropertyChanged(False, "ExpirationDate")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Family ID value.
    ''' </summary>
    ''' <value>
    ''' The system id of the family
    ''' </value>
    Public Property FamilyID As Integer?
        Get
            Return m_FamilyID
        End Get
        Set(value As Integer?)

            ' Both copy paths set FamilyID, from the FoodInstrument or from the EBT transaction,
            ' so its source depends on the constructor used.
            If Not Object.Equals(m_FamilyID, value) Then
                m_FamilyID = value
                ProcessPropertyChanged(False, "FamilyID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Family WIC ID value.
    ''' </summary>
    ''' <value>
    ''' The family identifier that represents the WIC ID number assigned 
    ''' to the family by the clinic.
    ''' </value>
    Public Property FamilyWicID As String
        Get
            Return m_FamilyWicID
        End Get
        Set(value As String)

            If Not Object.Equals(m_FamilyWicID, value) Then
                m_FamilyWicID = value
                ProcessPropertyChanged(False, "FamilyWicID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or set the first use date value.
    ''' </summary>
    ''' <value>
    ''' The date the family first used the 
    ''' benefit item.
    ''' </value>
    ''' <remarks>
    ''' The date is provided by the EBT vendor
    ''' </remarks>
    Public Property FirstUseDate As DateTime?
        Get
            Return m_FirstUseDate
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_FirstUseDate, value) Then
                m_FirstUseDate = value
                ProcessPropertyChanged(False, "FirstUseDate")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or set the food instrument ID
    ''' </summary>
    Public Property FoodInstrumentID As Integer?
        Get
            Return m_FoodInstrumentID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_FoodInstrumentID, value) Then
                m_FoodInstrumentID = value
                ProcessPropertyChanged(False, "FoodInstrumentID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Food InstrumentType ID value.
    ''' </summary>
    ''' <value>
    ''' The system id of the food instrument type
    ''' </value>
    Public Property FoodInstrumentTypeID As Integer?
        Get
            Return m_FoodInstrumentTypeID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_FoodInstrumentTypeID, value) Then
                m_FoodInstrumentTypeID = value
                ProcessPropertyChanged(False, "FoodInstrumentTypeID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' EBT path only. It is never written back by CopyValuesTo.
    ''' </summary>
    Public Property ForwardingInstitutionId As String
        Get
            Return m_ForwardingInstitutionId
        End Get
        Set(value As String)
            If Not Object.Equals(m_ForwardingInstitutionId, value) Then
                m_ForwardingInstitutionId = value
                ProcessPropertyChanged(False, "ForwardingInstitutionId")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the ID value
    ''' </summary>
    Public Property ID As Integer?
        Get
            Return m_ID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_ID, value) Then
                m_ID = value
                ProcessPropertyChanged(False, "ID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or set the Individual ID of the WIC Participant
    ''' </summary>
    Public Property IndividualID As Integer?
        Get
            Return m_IndividualID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_IndividualID, value) Then
                m_IndividualID = value
                ProcessPropertyChanged(False, "IndividualID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Nullable and set only from the EBT transaction. Nothing stays distinct from False in the
    ''' setter comparison.
    ''' </summary>
    Public Property IsDebit As Boolean?
        Get
            Return m_IsDebit
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_IsDebit, value) Then
                m_IsDebit = value
                ProcessPropertyChanged(False, "IsDebit")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the value that determines
    ''' if the food instrument is to be excluded from nte calculations.
    ''' </summary>
    Public Property IsExcludedFromNTE As Boolean
        Get
            Return m_IsExcludedFromNTE
        End Get
        Set(value As Boolean)

            If Not Object.Equals(m_IsExcludedFromNTE, value) Then
                m_IsExcludedFromNTE = value
                ProcessPropertyChanged(False, "IsExcludedFromNTE")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Non-nullable and set only from the EBT transaction, so on the food instrument path it stays
    ''' False.
    ''' </summary>
    Public Property IsReconciled As Boolean
        Get
            Return m_IsReconciled
        End Get
        Set(value As Boolean)

            If Not Object.Equals(m_IsReconciled, value) Then
                m_IsReconciled = value
                ProcessPropertyChanged(False, "IsReconciled")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Nullable and set only from the FoodInstrument.
    ''' </summary>
    Public Property IsSenttoBank As Boolean?
        Get
            Return m_IsSenttoBank
        End Get
        Set(value As Boolean?)
            If Not Object.Equals(m_IsSenttoBank, value) Then
                m_IsSenttoBank = value
                ProcessPropertyChanged(False, "IsSenttoBank")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the issued date value.
    ''' </summary>
    ''' <value>
    ''' The date that represents the date the 
    ''' compliance will issued.
    ''' </value>
    ''' <remarks>
    ''' This is set to ready when the checklist is completed.
    ''' </remarks>
    Public Property IssuedDate As DateTime?
        Get
            Return m_IssuedDate
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_IssuedDate, value) Then
                m_IssuedDate = value
                ProcessPropertyChanged(False, "IssuedDate")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Last modified by AppUser ID value.
    ''' </summary>
    ''' <value>
    ''' The id value of the app user. Typically this is the employee
    ''' of the clinic.
    ''' </value>
    Public Property LastModifiedByAppUserID As Integer
        Get
            Return m_LastModifiedByAppUserID
        End Get
        Set(value As Integer)

            If Not Object.Equals(m_LastModifiedByAppUserID, value) Then
                m_LastModifiedByAppUserID = value
                ProcessPropertyChanged(False, "LastModifiedByAppUserID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the last modified date value.
    ''' </summary>
    ''' <value>
    ''' The last modified date value represents the 
    ''' date and time that the record changed 
    ''' last.
    ''' </value>
    Public Property LastModifiedDate As DateTime
        Get
            Return m_LastModifiedDate
        End Get
        Set(value As DateTime)

            If Not Object.Equals(m_LastModifiedDate, value) Then
                m_LastModifiedDate = value
                ProcessPropertyChanged(False, "LastModifiedDate")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Copied on both paths, from the FoodInstrument or from the EBT transaction.
    ''' </summary>
    Public Property LastUseDate As DateTime?
        Get
            Return m_LastUseDate
        End Get
        Set(value As DateTime?)
            If Not Object.Equals(m_LastUseDate, value) Then
                m_LastUseDate = value
                ProcessPropertyChanged(False, "LastUseDate")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set only from the EBT transaction.
    ''' </summary>
    Public Property lkEBTRejectionReasonID As Integer?
        Get
            Return m_lkEBTRejectionReasonID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_lkEBTRejectionReasonID, value) Then
                m_lkEBTRejectionReasonID = value
                ProcessPropertyChanged(False, "lkEBTRejectionReasonID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Get or set the template ID based on the manual copy
    ''' of the food instrument controlled by OIC.
    ''' </summary>
    Public Property ManualTemplateID As Integer?
        Get
            Return m_ManualTemplateID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_ManualTemplateID, value) Then
                m_ManualTemplateID = value
                ProcessPropertyChanged(False, "ManualTemplateID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the MockParticipant ID value.
    ''' </summary>
    ''' <value>
    ''' The system id of the MockParticipant 
    ''' </value>
    Public Property MockParticipantID As Integer?
        Get
            Return m_MockParticipantID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_MockParticipantID, value) Then
                m_MockParticipantID = value
                ProcessPropertyChanged(False, "MockParticipantID")
            End If

        End Set
    End Property

    Public Property MockParticipant As MockParticipant
        Get
            Return m_MockParticipant
        End Get
        Set(value As MockParticipant)

            ' Uses a reference comparison instead of Object.Equals, so a different instance with
            ' identical data still notifies. The second name tells bindings that
            ' MockParticipantName, which is computed from this object, has changed too.
            If Not (m_MockParticipant Is value) Then
                m_MockParticipant = value
                ProcessPropertyChanged(False, "MockParticipant", "MockParticipantName")
            End If

        End Set
    End Property

    Public ReadOnly Property MockParticipantName As String
        Get
            ' Returns String.Empty rather than Nothing when no participant is attached. Otherwise
            ' it returns the participant's FullName as it is.
            If (m_MockParticipant Is Nothing) Then
                Return String.Empty
            End If

            Return m_MockParticipant.FullName
        End Get
    End Property
    ''' <summary>
    ''' Set only from the FoodInstrument. It takes no part in ComputeValues.
    ''' </summary>
    Public Property ObligationAmount As Decimal?
        Get
            Return m_ObligationAmount
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_ObligationAmount, value) Then
                m_ObligationAmount = value
                ProcessPropertyChanged(False, "ObligationAmount")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Copied on both paths. It is independent of the receipt totals that ComputeValues and
    ''' ResetValues manage.
    ''' </summary>
    Public Property PaidAmount As Decimal?
        Get
            Return m_PaidAmount
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_PaidAmount, value) Then
                m_PaidAmount = value
                ProcessPropertyChanged(False, "PaidAmount")
            End If

        End Set
    End Property
    Public Property OriginalReceiptTotalAmount As Decimal?
        Get
            ' Rounds only when read, so the stored value keeps full precision. Math.Round with no
            ' mode rounds half to even: a stored 12.345 reads as 12.34, and 12.355 reads as 12.36.
            If (m_OriginalReceiptTotalAmount Is Nothing) Then
                Return Nothing
            Else
                Return System.Math.Round(m_OriginalReceiptTotalAmount.Value, 2)
            End If

        End Get
        Set(value As Decimal?)

            ' The setter compares against the unrounded field. Changing 12.341 to 12.344 therefore
            ' notifies, even though both read as 12.34.
            If Not Object.Equals(m_OriginalReceiptTotalAmount, value) Then
                m_OriginalReceiptTotalAmount = value
                ProcessPropertyChanged(False, "OriginalReceiptTotalAmount")
            End If

        End Set
    End Property

    Public Property ReceiptTotalAmount As Decimal?
        Get
            ' Same two-decimal rounding on read. Both CopyValuesTo overloads read this property,
            ' not the field, so the model receives the rounded total.
            If (m_ReceiptTotalAmount Is Nothing) Then
                Return Nothing
            Else
                Return System.Math.Round(m_ReceiptTotalAmount.Value, 2)
            End If

        End Get
        Set(value As Decimal?)

            ' The constructors set this property and OriginalReceiptTotalAmount from the same
            ' model value, so both start equal.
            If Not Object.Equals(m_ReceiptTotalAmount, value) Then
                m_ReceiptTotalAmount = value
                ProcessPropertyChanged(False, "ReceiptTotalAmount")
            End If

        End Set
    End Property
    Public Property PaidDate As DateTime?
        Get
            Return m_PaidDate
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_PaidDate, value) Then
                m_PaidDate = value
                ProcessPropertyChanged(False, "PaidDate")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Set only on the EBT path. Object.Equals here uses the equality ParticipationMonth defines,
    ''' which is reference equality unless that class overrides Equals.
    ''' </summary>
    Public Property ParticipationMonth As ParticipationMonth
        Get
            Return m_ParticipationMonth
        End Get
        Set(value As ParticipationMonth)

            If Not Object.Equals(m_ParticipationMonth, value) Then
                m_ParticipationMonth = value
                ProcessPropertyChanged(False, "ParticipationMonth")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Copied on both paths, separately from the ParticipationMonth object. On the food instrument
    ''' path, only this ID is set and ParticipationMonth stays Nothing.
    ''' </summary>
    Public Property ParticipationMonthID As Integer?
        Get
            Return m_ParticipationMonthID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_ParticipationMonthID, value) Then
                m_ParticipationMonthID = value
                ProcessPropertyChanged(False, "ParticipationMonthID")
            End If

        End Set
    End Property
    Public Property PeerGroupID As Integer?
        Get
            Return m_PeerGroupID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_PeerGroupID, value) Then
                m_PeerGroupID = value
                ProcessPropertyChanged(False, "PeerGroupID")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Set only from the EBT transaction. The food instrument path copies PeerGroupID but not a
    ''' name.
    ''' </summary>
    Public Property PeerGroupName As String
        Get
            Return m_PeerGroupName
        End Get
        Set(value As String)
            If Not Object.Equals(m_PeerGroupName, value) Then
                m_PeerGroupName = value
                ProcessPropertyChanged(False, "PeerGroupName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only from the FoodInstrument.
    ''' </summary>
    Public Property PresentmentAmount As Decimal?
        Get
            Return m_PresentmentAmount
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_PresentmentAmount, value) Then
                m_PresentmentAmount = value
                ProcessPropertyChanged(False, "PresentmentAmount")
            End If

        End Set
    End Property
    ''' <summary>
    ''' On the food instrument path, this holds the full name looked up from the instrument's
    ''' creator ID, not a stored printer name.
    ''' </summary>
    Public Property PrintedBy As String
        Get
            Return m_PrintedBy
        End Get
        Set(value As String)

            If Not Object.Equals(m_PrintedBy, value) Then
                m_PrintedBy = value
                ProcessPropertyChanged(False, "PrintedBy")
            End If

        End Set
    End Property
    Public Property PrintDate As DateTime?
        Get
            Return m_PrintDate
        End Get
        Set(value As DateTime?)

            If Not Object.Equals(m_PrintDate, value) Then
                m_PrintDate = value
                ProcessPropertyChanged(False, "PrintDate")
            End If

        End Set
    End Property
    Public Property PrintName As String
        Get
            Return m_PrintName
        End Get
        Set(value As String)
            If Not Object.Equals(m_PrintName, value) Then
                m_PrintName = value
                ProcessPropertyChanged(False, "PrintName")
            End If
        End Set
    End Property

    ''' <summary>
    ''' EBT path only. It is never written back by CopyValuesTo.
    ''' </summary>
    Public Property ReceivingInstitutionId As String
        Get
            Return m_ReceivingInstitutionId
        End Get
        Set(value As String)
            If Not Object.Equals(m_ReceivingInstitutionId, value) Then
                m_ReceivingInstitutionId = value
                ProcessPropertyChanged(False, "ReceivingInstitutionId")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set only from the EBT transaction.
    ''' </summary>
    Public Property RequestedAmount As Decimal?
        Get
            Return m_RequestedAmount
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_RequestedAmount, value) Then
                m_RequestedAmount = value
                ProcessPropertyChanged(False, "RequestedAmount")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Gets or set the serial number values. This is typically set for each
    ''' food instrument template
    ''' </summary>
    Public Property SerialNumber As Decimal?
        Get
            Return m_SerialNumber
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_SerialNumber, value) Then
                m_SerialNumber = value
                ProcessPropertyChanged(False, "SerialNumber")
            End If

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Signature ID value.
    ''' </summary>
    ''' <value>
    ''' The system id of the resource
    ''' </value>
    Public Property SignatureID As Integer?
        Get
            Return m_SignatureID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_SignatureID, value) Then
                m_SignatureID = value
                ProcessPropertyChanged(False, "SignatureID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Set only from the EBT transaction.
    ''' </summary>
    Public Property StateAgencyID As Integer?
        Get
            Return m_StateAgencyID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_StateAgencyID, value) Then
                m_StateAgencyID = value
                ProcessPropertyChanged(False, "StateAgencyID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Set only from the EBT transaction. It is not included in the receipt total computed by
    ''' ComputeValues.
    ''' </summary>
    Public Property TotalNTEAdjustment As Decimal?
        Get
            Return m_TotalNTEAdjustment
        End Get
        Set(value As Decimal?)

            If Not Object.Equals(m_TotalNTEAdjustment, value) Then
                m_TotalNTEAdjustment = value
                ProcessPropertyChanged(False, "TotalNTEAdjustment")
            End If

        End Set
    End Property
    Public Property VendorCardTerminalId As String
        Get
            Return m_VendorCardTerminalId
        End Get
        Set(value As String)

            If Not Object.Equals(m_VendorCardTerminalId, value) Then
                m_VendorCardTerminalId = value
                ProcessPropertyChanged(False, "VendorCardTerminalId")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Copied on both paths.
    ''' </summary>
    Public Property VendorID As Integer?
        Get
            Return m_VendorID
        End Get
        Set(value As Integer?)

            If Not Object.Equals(m_VendorID, value) Then
                m_VendorID = value
                ProcessPropertyChanged(False, "VendorID")
            End If

        End Set
    End Property
    ''' <summary>
    ''' Reads model.Vendorname from the EBT transaction. The food instrument path sets VendorID
    ''' only, so this stays Nothing there.
    ''' </summary>
    Public Property VendorName As String
        Get
            Return m_VendorName
        End Get
        Set(value As String)

            If Not Object.Equals(m_VendorName, value) Then
                m_VendorName = value
                ProcessPropertyChanged(False, "VendorName")
            End If

        End Set
    End Property

    Public Property VendorTransactionDateTime As DateTime?
        Get
            Return m_VendorTransactionDateTime
        End Get
        Set(value As DateTime?)
            If Not Object.Equals(m_VendorTransactionDateTime, value) Then
                m_VendorTransactionDateTime = value
                ProcessPropertyChanged(False, "VendorTransactionDateTime")
            End If
        End Set
    End Property

    Public Property VendorWicId As String
        Get
            Return m_VendorWicId
        End Get
        Set(value As String)
            If Not Object.Equals(m_VendorWicId, value) Then
                m_VendorWicId = value
                ProcessPropertyChanged(False, "VendorWicId")
            End If
        End Set
    End Property

    Public Property Items As List(Of ComplianceBuyRedeemedItemDetailVM)
        Get
            ' Creates an empty list on first read. Callers therefore never get Nothing here, and
            ' ComputeValues can enumerate Items without a check.
            If m_Items Is Nothing Then
                m_Items = New List(Of ComplianceBuyRedeemedItemDetailVM)
            End If
            Return m_Items
        End Get
        Set(ByVal value As List(Of ComplianceBuyRedeemedItemDetailVM))
            ' Uses a reference comparison: assigning a new list notifies even if it holds the same
            ' items. Adding to or removing from the existing list raises no notification from this
            ' class.
            If Not Object.ReferenceEquals(m_Items, value) Then
                m_Items = value
                ProcessPropertyChanged(False, "Items")
            End If
        End Set
    End Property


#End Region

    Private Sub CopyValuesFrom(ByVal model As Model.ComplianceBuyDetail)
        ' A Nothing model leaves every property as it was.
        If model Is Nothing Then Return

        ' Header fields come first, then the nested instrument, then the totals, then the detail
        ' rows. Only the instrument copy depends on a nested object that may be Nothing.
        Me.ID = model.ID
        Me.CreatedByAppUserID = model.CreatedByAppUserID
        Me.CreatedDate = model.CreatedDate

        ' A Nothing FoodInstrument leaves all instrument-derived properties, including
        ' FoodInstrumentID, at their defaults, and the rest of this method still runs.
        CopyValuesFrom(model.FoodInstrument)

        ' Both totals are loaded from the same figure. ComputeValues later changes only
        ' ReceiptTotalAmount, which lets ResetValues return to this loaded value.
        Me.OriginalReceiptTotalAmount = model.ReceiptTotalAmount
        Me.ReceiptTotalAmount = model.ReceiptTotalAmount

        ' Replaces Items with a new list built from the detail rows. A Nothing detail list leaves
        ' Items unchanged.
        CopyValuesFrom(model.ComplianceBuyFoodInstrumentDetails)
    End Sub

    ''' <summary>
    ''' Writes back only the identity, audit fields, FoodInstrumentID, the rounded receipt total and
    ''' the detail rows. All other properties, including anything edited on the instrument, are not
    ''' transferred.
    ''' </summary>
    Private Sub CopyValuesTo(ByVal model As Model.ComplianceBuyDetail)
        If model Is Nothing Then Return

        ' GetValueOrDefault(0) sends an unset ID to the model as 0.
        model.ID = Me.ID.GetValueOrDefault(0)
        model.CreatedByAppUserID = Me.CreatedByAppUserID
        model.CreatedDate = Me.CreatedDate
        model.FoodInstrumentID = Me.FoodInstrumentID.GetValueOrDefault(0)
        ' Reads through the rounding getter, so a working total of 7.345 is stored in the model as
        ' 7.34.
        model.ReceiptTotalAmount = Me.ReceiptTotalAmount

        ' Appends to whatever list the model already holds. It does not replace that list.
        CopyValuesTo(model.ComplianceBuyFoodInstrumentDetails)
    End Sub

    Private Sub CopyValuesFrom(model As FoodInstrument)
        ' A Nothing instrument is skipped, and the caller continues with totals and items.
        If (model Is Nothing) Then Return

        Me.ClinicID = model.ClinicID
        Me.CommentThreadID = model.CommentThreadID
        Me.ctFICreationStatusID = model.ctFICreationStatusID

        Me.ExpirationDate = model.ExpirationDate
        Me.FamilyID = model.FamilyID
        Me.FirstUseDate = model.FirstUseDate
        ' The instrument's ID goes into FoodInstrumentID, while Me.ID keeps the compliance-buy
        ' detail ID set by the caller.
        Me.FoodInstrumentID = model.ID
        Me.FoodInstrumentTypeID = model.FoodInstrumentTypeID

        Me.IsExcludedFromNTE = model.IsExcludedFromNTE
        Me.IsSenttoBank = model.IsSenttoBank
        Me.IssuedDate = model.IssuedDate
        Me.LastUseDate = model.LastUseDate
        Me.ManualTemplateID = model.ManualTemplateID
        ' Only the ID is copied here. The MockParticipant object itself is attached later by
        ' CopyValuesFrom with a participant list.
        Me.MockParticipantID = model.MockParticipantID
        Me.ObligationAmount = model.ObligationAmount
        Me.PaidAmount = model.PaidAmount
        Me.PaidDate = model.PaidDate
        Me.ParticipationMonthID = model.ParticipationMonthID
        Me.PeerGroupID = model.PeerGroupID
        Me.PresentmentAmount = model.PresentmentAmount
        ' Derived through AppUser.GetFullName from the instrument's CreatedByAppUserID, not copied
        ' from a printer field on the instrument.
        Me.PrintedBy = Tormevo.Model.AppUser.GetFullName(model.CreatedByAppUserID)
        Me.PrintDate = model.PrintDate
        Me.PrintName = model.PrintName
        ' Direct field writes, so neither name raises a change notification.
        Me.m_FirstName = model.FirstName
        Me.m_LastName = model.LastName
        Me.SerialNumber = model.SerialNumber


        Me.SignatureID = model.SignatureID
        Me.VendorID = model.VendorID
    End Sub

    ''' <summary>
    ''' Wraps each detail row in its own ComplianceBuyRedeemedItemDetailVM, in source order. An
    ''' empty list gives an empty Items, and a Nothing list leaves Items unchanged.
    ''' </summary>
    Private Sub CopyValuesFrom(ByVal model As List(Of Model.ComplianceBuyFoodInstrumentDetail))
        If model Is Nothing Then Return

        Dim itemList As New List(Of ComplianceBuyRedeemedItemDetailVM)
        model.ForEach(Sub(m) itemList.Add(New ComplianceBuyRedeemedItemDetailVM(m)))

        ' Assigned through the property, so the reference-changed notification for Items fires.
        Me.Items = itemList

    End Sub

    ''' <summary>
    ''' Adds each view-model item to the end of the model's list, converting it to the model detail
    ''' type as it is added. Existing entries are kept, so calling this twice on the same list adds
    ''' every item twice.
    ''' </summary>
    Private Sub CopyValuesTo(ByVal model As List(Of Model.ComplianceBuyFoodInstrumentDetail))

        Dim itemList = model

        ' If the model has no list, nothing is copied and no list is created for it.
        If itemList Is Nothing Then Return
        If Me.Items Is Nothing Then Return

        Me.Items.ForEach(Sub(m) itemList.Add(m))

    End Sub
    ''' <summary>
    ''' EBT counterpart of the ComplianceBuyDetail copy. It follows the same order: header, nested
    ''' transaction, totals, detail rows.
    ''' </summary>
    Private Sub CopyValuesFrom(ByVal model As Model.ComplianceBuyEBTRedemptionTransaction)
        If model Is Nothing Then Return

        Me.ID = model.ID
        Me.CreatedByAppUserID = model.CreatedByAppUserID
        Me.CreatedDate = model.CreatedDate
        ' A Nothing transaction leaves every EBT-derived property at its default, and the totals
        ' and items are still copied.
        CopyValuesFrom(model.EBTRedemptionTransaction)

        Me.OriginalReceiptTotalAmount = model.ReceiptTotalAmount
        ' Both totals start equal here as well, so ResetValues works the same way on this path.
        Me.ReceiptTotalAmount = model.ReceiptTotalAmount

        ' Builds Items from the EBT detail rows. A Nothing list leaves Items unchanged.
        CopyValuesFrom(model.ComplianceBuyEBTRedemptionTransactionDetails)
    End Sub

    ''' <summary>
    ''' Fills the EBT-only fields and also overwrites the shared ones (FamilyID, FirstUseDate,
    ''' LastUseDate, PaidAmount, PaidDate, PeerGroupID, VendorID, MockParticipantID). A Nothing
    ''' transaction is skipped.
    ''' </summary>
    Private Sub CopyValuesFrom(model As EBTRedemptionTransaction)
        If (model Is Nothing) Then Return


        Me.AcquiringInstitutionId = model.AcquiringInstitutionId
        Me.ctEBTRedemptionTransactionTypeID = model.ctEBTRedemptionTransactionTypeID
        Me.DiscountAmount = model.DiscountAmount
        Me.EBTCardInventoryItemID = model.EBTCardInventoryItemID
        ' The transaction's own ID. CopyValuesTo returns it as EBTRedemptionTransactionID, with
        ' Nothing sent as 0.
        Me.EBTRedemptionTransactionID = model.ID
        Me.EBTTransactionDateTime = model.EBTTransactionDateTime
        Me.EBTUniqueTransactionID = model.EBTUniqueTransactionID
        Me.FamilyID = model.FamilyID
        ' This WIC ID is kept only until CopyValuesFrom(MockParticipant) runs, which replaces it
        ' with the participant's FamilyIdentifier.
        Me.FamilyWicID = model.FamilyWicID
        Me.FirstUseDate = model.FirstUseDate
        Me.ForwardingInstitutionId = model.ForwardingInstitutionId

        Me.IndividualID = model.IndividualID

        Me.IsDebit = model.IsDebit
        Me.IsReconciled = model.IsReconciled
        Me.LastUseDate = model.LastUseDate
        Me.lkEBTRejectionReasonID = model.lkEBTRejectionReasonID
        Me.MockParticipantID = model.MockParticipantID
        Me.PaidAmount = model.PaidAmount
        Me.PaidDate = model.PaidDate
        ' Copies both the ParticipationMonth object and its ID, so bindings can use either one on
        ' this path.
        Me.ParticipationMonth = model.ParticipationMonth
        Me.ParticipationMonthID = model.ParticipationMonthID
        Me.PeerGroupID = model.PeerGroupID
        Me.PeerGroupName = model.PeerGroupName
        Me.ReceivingInstitutionId = model.ReceivingInstitutionId
        Me.RequestedAmount = model.RequestedAmount
        Me.StateAgencyID = model.StateAgencyID
        Me.TotalNTEAdjustment = model.TotalNTEAdjustment
        Me.VendorCardTerminalId = model.VendorCardTerminalId
        Me.VendorID = model.VendorID
        Me.VendorName = model.Vendorname
        Me.VendorTransactionDateTime = model.VendorTransactionDateTime
        Me.VendorWicId = model.VendorWicId
    End Sub

    ''' <summary>
    ''' Writes back only the identity, audit fields, EBTRedemptionTransactionID, the rounded receipt
    ''' total and the detail rows. All other EBT fields are not transferred.
    ''' </summary>
    Private Sub CopyValuesTo(ByVal model As Model.ComplianceBuyEBTRedemptionTransaction)
        If model Is Nothing Then Return

        model.ID = Me.ID.GetValueOrDefault(0)
        model.CreatedByAppUserID = Me.CreatedByAppUserID
        model.CreatedDate = Me.CreatedDate
        model.EBTRedemptionTransactionID = Me.EBTRedemptionTransactionID.GetValueOrDefault(0)
        ' Reads through the rounding getter, so the model receives a value rounded to two
        ' decimals.
        model.ReceiptTotalAmount = Me.ReceiptTotalAmount

        ' Appends to the model's existing EBT detail list. It does not replace that list.
        CopyValuesTo(model.ComplianceBuyEBTRedemptionTransactionDetails)
    End Sub

    ''' <summary>
    ''' Same wrapping as the food instrument detail overload, but for EBT detail rows. Order is
    ''' preserved, and a Nothing list leaves Items unchanged.
    ''' </summary>
    Private Sub CopyValuesFrom(ByVal model As List(Of Model.ComplianceBuyEBTRedemptionTransactionDetail))
        If model Is Nothing Then Return

        Dim itemList As New List(Of ComplianceBuyRedeemedItemDetailVM)
        model.ForEach(Sub(m) itemList.Add(New ComplianceBuyRedeemedItemDetailVM(m)))

        Me.Items = itemList

    End Sub
    ''' <summary>
    ''' Appends each item, converted to the EBT detail model type, to the model's list. A Nothing
    ''' model list causes nothing to be copied.
    ''' </summary>
    Private Sub CopyValuesTo(ByVal model As List(Of Model.ComplianceBuyEBTRedemptionTransactionDetail))

        Dim itemList = model

        If itemList Is Nothing Then Return
        If Me.Items Is Nothing Then Return

        Me.Items.ForEach(Sub(m) itemList.Add(m))

    End Sub

    ''' <summary>
    ''' Must run after a model copy has set MockParticipantID. For example, with MockParticipantID
    ''' 17 and a list holding IDs 5, 17, 17, the first entry with ID 17 is attached. If there is no
    ''' match, FirstOrDefault returns Nothing, which clears the participant and FamilyWicID.
    ''' </summary>
    Public Sub CopyValuesFrom(model As List(Of MockParticipant))
        If model IsNot Nothing Then
            ' An unset MockParticipantID becomes 0, so only a participant whose ID is 0 can match
            ' it.
            Dim participantID As Integer = Me.MockParticipantID.GetValueOrDefault(0)
            CopyValuesFrom((From m In model
                            Where m.ID = participantID).FirstOrDefault)
        Else
            ' A Nothing list is handled like a failed lookup: the participant is cleared and
            ' FamilyWicID becomes String.Empty.
            CopyValuesFrom(CType(Nothing, MockParticipant))
        End If
    End Sub

    ''' <summary>
    ''' Attaches the participant first, which also notifies MockParticipantName. It then replaces
    ''' FamilyWicID, overriding any value copied from an EBT transaction.
    ''' </summary>
    Public Sub CopyValuesFrom(model As MockParticipant)
        Me.MockParticipant = model

        If (model IsNot Nothing) Then
            Me.FamilyWicID = model.FamilyIdentifier
        Else
            ' Uses String.Empty rather than Nothing, so it differs from a Nothing WIC ID in the
            ' setter comparison and always notifies in that case.
            Me.FamilyWicID = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Undoes ComputeValues by restoring the loaded total. Writing the field directly and then
    ''' notifying means bindings refresh even when the value is already equal, and an original of
    ''' Nothing makes the working total Nothing again.
    ''' </summary>
    Public Sub ResetValues()
        m_ReceiptTotalAmount = m_OriginalReceiptTotalAmount
        ProcessPropertyChanged(False, "ReceiptTotalAmount")
    End Sub

    Public Sub ComputeValues()

        ' Adds up AdjustedItemCost across Items, with Nothing counted as 0. For example, costs of
        ' 4.25, Nothing and 3.10 give 7.35. Empty Items give 0, not Nothing.
        ' OriginalReceiptTotalAmount is left untouched, so ResetValues can still undo this.
        m_ReceiptTotalAmount = (From m In Items _
                                Select m.AdjustedItemCost.GetValueOrDefault(0)).Sum()

        ' Notifies unconditionally, because the field was written directly and the setter's
        ' comparison was bypassed.
        ProcessPropertyChanged(False, "ReceiptTotalAmount")
    End Sub

    ''' <summary>
    ''' Implicit conversion to ComplianceBuyDetail. It always returns a new model, and a Nothing
    ''' view model yields a default-constructed detail with nothing copied into it.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal model As ComplianceBuyRedeemedItemVM) As Model.ComplianceBuyDetail

        Dim detail As New Model.ComplianceBuyDetail
            If Not (model Is Nothing) Then
                ' The private CopyValuesTo overload is reachable because the operator is declared
                ' inside this class. The argument's static type picks the ComplianceBuyDetail
                ' overload.
                model.CopyValuesTo(detail)
            End If
        Return detail
    End Operator

    ''' <summary>
    ''' Implicit conversion to ComplianceBuyEBTRedemptionTransaction. It always returns a new
    ''' transaction, and a Nothing view model yields a default-constructed one.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal model As ComplianceBuyRedeemedItemVM) As Model.ComplianceBuyEBTRedemptionTransaction

        Dim transaction As New Model.ComplianceBuyEBTRedemptionTransaction
        If Not (model Is Nothing) Then
            ' Picks the EBT CopyValuesTo overload, which writes EBTRedemptionTransactionID instead
            ' of FoodInstrumentID.
            model.CopyValuesTo(transaction)
        End If
        Return transaction
    End Operator


End Class
