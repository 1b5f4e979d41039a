Partial Public Class ConfigurationSettings
    Inherits ViewModelBase

#Region "Configuration Flags"

    ''' <summary>
    ''' The editable settings follow one pattern. The setter does nothing when the new value
    ''' equals the stored one; otherwise it stores the value, marks the page dirty and then
    ''' raises the change notification, so handlers already see the page as dirty. The
    ''' comparison is the shared Object.Equals, which boxes value types and treats two Nothing
    ''' values as equal. No setter here checks ranges, so zero and negative numbers are stored
    ''' as given.
    ''' </summary>
    Public Property IsFMBooklets As Boolean
        Get
            ' The getter returns the backing field as stored. In this class, only the scaled
            ' percentage and multiplier getters in the capacity region compute anything on read.
            Return m_IsFMBooklets
        End Get
        Set(ByVal value As Boolean)

            ' For a Boolean the guard counts only a real flip. Assigning True to a flag that
            ' already holds True leaves the page clean and raises nothing, so a view that writes
            ' back its current value does not register as an edit.
            If Not Equals(m_IsFMBooklets, value) Then
                m_IsFMBooklets = value
                SetPageDirty(True)
                RaisePropertyChanged("IsFMBooklets")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class links this flag to IsFMBooklets or IsFMEBT. Any mix of the three,
    ''' including all False or all True, is stored exactly as assigned.
    ''' </summary>
    Public Property IsFMChecks As Boolean
        Get
            Return m_IsFMChecks
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsFMChecks, value) Then
                m_IsFMChecks = value
                SetPageDirty(True)
                RaisePropertyChanged("IsFMChecks")
            End If
        End Set
    End Property

    Public Property IsFMEBT As Boolean
        Get
            Return m_IsFMEBT
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsFMEBT, value) Then
                m_IsFMEBT = value
                SetPageDirty(True)
                RaisePropertyChanged("IsFMEBT")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setters keep the partial and complete time frames as opposites: once either setter
    ''' changes its value, the other holds the inverse. Assigning the backing fields directly
    ''' skips this pairing.
    ''' </summary>
    Public Property IsPeerGroupEvaluationPartialTimeFrame As Boolean
        Get
            ' Between the two notifications of one change, a reader can see both flags equal. For
            ' example, with partial False and complete True, setting partial to True raises
            ' partial's notification while complete still reads True; only afterwards does the
            ' partner call set complete to False.
            Return m_IsPeerGroupEvaluationPartialTimeFrame
        End Get
        Set(ByVal value As Boolean)

            ' The equality guard is what ends the back-and-forth with
            ' IsPeerGroupEvaluationCompleteTimeFrame. That setter writes back Not (Not value),
            ' which equals the value just stored here, so this block is skipped on the return
            ' call. Without the guard the two setters would call each other until the stack
            ' overflows.
            If Not Equals(m_IsPeerGroupEvaluationPartialTimeFrame, value) Then
                m_IsPeerGroupEvaluationPartialTimeFrame = value
                SetPageDirty(True)
                RaisePropertyChanged("IsPeerGroupEvaluationPartialTimeFrame")
                ' The partner is updated only after this property's own notification, so a
                ' handler for this property still reads the old complete-time-frame value. One
                ' user change therefore marks the page dirty twice and raises two
                ' notifications. For example, setting partial to True sets complete to False,
                ' whose setter then tries partial = True and stops.
                IsPeerGroupEvaluationCompleteTimeFrame = Not value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The pairing is restored only when a setter changes its own field. With both fields False,
    ''' setting complete to True stores True, then sets partial to False, which already matches, so
    ''' the call stops there. Setting complete to False in that state changes nothing and leaves
    ''' both False.
    ''' </summary>
    Public Property IsPeerGroupEvaluationCompleteTimeFrame As Boolean
        Get
            Return m_IsPeerGroupEvaluationCompleteTimeFrame
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsPeerGroupEvaluationCompleteTimeFrame, value) Then
                m_IsPeerGroupEvaluationCompleteTimeFrame = value
                SetPageDirty(True)
                RaisePropertyChanged("IsPeerGroupEvaluationCompleteTimeFrame")
                ' This mirrors the partial-time-frame setter. Both sides must write the exact
                ' inverse, so that the return call finds the value already stored and stops.
                IsPeerGroupEvaluationPartialTimeFrame = Not value
            End If
        End Set
    End Property

    ''' <summary>
    ''' No code here ties this flag to MaximumNumberOfForcePayments or SelectedVoidReason. Turning
    ''' it off leaves those values stored as they were.
    ''' </summary>
    Public Property IsVoidFIAfterForcePay As Boolean
        Get
            Return m_IsVoidFIAfterForcePay
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsVoidFIAfterForcePay, value) Then
                m_IsVoidFIAfterForcePay = value
                SetPageDirty(True)
                RaisePropertyChanged("IsVoidFIAfterForcePay")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter receives an Integer, so any parsing or rounding of typed text happens before this
    ''' code runs. The stored count is exactly the number passed in.
    ''' </summary>
    Public Property MaximumNumberOfForcePayments As Integer
        Get
            Return m_MaximumNumberOfForcePayments
        End Get
        Set(ByVal value As Integer)
            If Not Equals(m_MaximumNumberOfForcePayments, value) Then
                m_MaximumNumberOfForcePayments = value
                SetPageDirty(True)
                RaisePropertyChanged("MaximumNumberOfForcePayments")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the editable settings, assigning this list never marks the page dirty and always
    ''' raises the notification, even when the same list is assigned again.
    ''' </summary>
    Public Property ForcePayVoidReasons As IList(Of Model.Lookup.FIVoidReason)
        Get
            ' The getter hands out the stored list object itself. Callers that add or remove items
            ' change this object's list without any change notification or dirty mark from this
            ' class.
            Return m_ForcePayVoidReasons
        End Get
        Set(value As IList(Of Model.Lookup.FIVoidReason))
            m_ForcePayVoidReasons = value
            RaisePropertyChanged("ForcePayVoidReasons")
        End Set
    End Property

    ''' <summary>
    ''' The selected reason is held apart from ForcePayVoidReasons. Nothing here requires it to be
    ''' one of that list's items, and Nothing is accepted as a selection.
    ''' </summary>
    Public Property SelectedVoidReason As Model.Lookup.FIVoidReason
        Get
            Return m_SelectedVoidReason
        End Get
        Set(ByVal value As Model.Lookup.FIVoidReason)

            ' FIVoidReason's Equals decides whether picking a different but equal instance
            ' counts as a change. With reference equality, any new instance marks the page
            ' dirty.
            If Not Equals(m_SelectedVoidReason, value) Then
                ' Moving from a reason to Nothing, or from Nothing to a reason, always counts as a
                ' change, because the shared Object.Equals treats Nothing as equal only to
                ' Nothing.
                m_SelectedVoidReason = value
                SetPageDirty(True)
                RaisePropertyChanged("SelectedVoidReason")
            End If
        End Set
    End Property

    Public Property IsStandardPackageSelected As Boolean
        Get
            Return m_IsStandardPackageSelected
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsStandardPackageSelected, value) Then
                m_IsStandardPackageSelected = value
                SetPageDirty(True)
                RaisePropertyChanged("IsStandardPackageSelected")
                ' The second notification names IsStandardFoodPackage, so anything bound to that
                ' name re-reads it whenever this selection flips. It is raised last, after the
                ' dirty mark and this property's own notification, and only on a real change.
                RaisePropertyChanged("IsStandardFoodPackage")
            End If
        End Set
    End Property

    ''' <summary>
    ''' No code here makes the standard-package and manual-template selections exclusive, unlike the
    ''' paired time-frame properties. Both can be True at the same time.
    ''' </summary>
    Public Property IsManualTemplateSelected As Boolean
        Get
            Return m_IsManualTemplateSelected
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsManualTemplateSelected, value) Then
                m_IsManualTemplateSelected = value
                SetPageDirty(True)
                RaisePropertyChanged("IsManualTemplateSelected")
                ' As with the package selection, the extra notification for IsManualTemplate is
                ' raised only when the stored value actually changes, and only after the dirty
                ' mark.
                RaisePropertyChanged("IsManualTemplate")
            End If
        End Set
    End Property

    Public Property IsImmunizationConsentRequired As Boolean
        Get
            Return m_IsImmunizationConsentRequired
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_IsImmunizationConsentRequired, value) Then
                m_IsImmunizationConsentRequired = value
                SetPageDirty(True)
                RaisePropertyChanged("IsImmunizationConsentRequired")
            End If
        End Set
    End Property

#End Region

#Region "Peer Group"

    ''' <summary>
    ''' Decimals compare by amount, not by scale, so changing 5.0 to 5.00 counts as no change.
    ''' The page stays clean and no notification is raised.
    ''' </summary>
    Public Property LowVarianceInPrice As Decimal
        Get
            Return m_LowVarianceInPrice
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LowVarianceInPrice, value) Then
                m_LowVarianceInPrice = value
                SetPageDirty(True)
                RaisePropertyChanged("LowVarianceInPrice")
            End If
        End Set
    End Property

    Public Property LowVarianceComparedToMaximum As Decimal
        Get
            Return m_LowVarianceComparedToMaximum
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LowVarianceComparedToMaximum, value) Then
                m_LowVarianceComparedToMaximum = value
                SetPageDirty(True)
                RaisePropertyChanged("LowVarianceComparedToMaximum")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Percentage-like thresholds in this region are stored as entered, not divided by 100 like the
    ''' capacity targets. Entering 25 therefore stores 25.
    ''' </summary>
    Public Property LargePercentAtSamePrice As Decimal
        Get
            Return m_LargePercentAtSamePrice
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargePercentAtSamePrice, value) Then
                m_LargePercentAtSamePrice = value
                SetPageDirty(True)
                RaisePropertyChanged("LargePercentAtSamePrice")
            End If
        End Set
    End Property

    Public Property HighVarianceInFormulaPrice As Decimal
        Get
            Return m_HighVarianceInFormulaPrice
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighVarianceInFormulaPrice, value) Then
                m_HighVarianceInFormulaPrice = value
                SetPageDirty(True)
                RaisePropertyChanged("HighVarianceInFormulaPrice")
            End If
        End Set
    End Property

    Public Property HighAveragePriceInPeerGroup As Decimal
        Get
            Return m_HighAveragePriceInPeerGroup
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighAveragePriceInPeerGroup, value) Then
                m_HighAveragePriceInPeerGroup = value
                SetPageDirty(True)
                RaisePropertyChanged("HighAveragePriceInPeerGroup")
            End If
        End Set
    End Property

    Public Property HighAveragePriceComparedToMAR As Decimal
        Get
            Return m_HighAveragePriceComparedToMAR
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighAveragePriceComparedToMAR, value) Then
                m_HighAveragePriceComparedToMAR = value
                SetPageDirty(True)
                RaisePropertyChanged("HighAveragePriceComparedToMAR")
            End If
        End Set
    End Property

    Public Property RedeemedPriceHigherThanListPrice As Decimal
        Get
            Return m_RedeemedPriceHigherThanListPrice
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_RedeemedPriceHigherThanListPrice, value) Then
                m_RedeemedPriceHigherThanListPrice = value
                SetPageDirty(True)
                RaisePropertyChanged("RedeemedPriceHigherThanListPrice")
            End If
        End Set
    End Property

    Public Property LargePercentOfHighPricedChecks As Decimal
        Get
            Return m_LargePercentOfHighPricedChecks
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargePercentOfHighPricedChecks, value) Then
                m_LargePercentOfHighPricedChecks = value
                SetPageDirty(True)
                RaisePropertyChanged("LargePercentOfHighPricedChecks")
            End If
        End Set
    End Property

    ''' <summary>
    ''' No ordering between the high and low volume thresholds is enforced. A LowVolumeOfWICBusiness
    ''' above this value is stored without complaint.
    ''' </summary>
    Public Property HighVolumeOfWICBusiness As Decimal
        Get
            Return m_HighVolumeOfWICBusiness
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighVolumeOfWICBusiness, value) Then
                m_HighVolumeOfWICBusiness = value
                SetPageDirty(True)
                RaisePropertyChanged("HighVolumeOfWICBusiness")
            End If
        End Set
    End Property

    Public Property LowVolumeOfWICBusiness As Decimal
        Get
            Return m_LowVolumeOfWICBusiness
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LowVolumeOfWICBusiness, value) Then
                m_LowVolumeOfWICBusiness = value
                SetPageDirty(True)
                RaisePropertyChanged("LowVolumeOfWICBusiness")
            End If
        End Set
    End Property

    Public Property VolumeOfWICBusiness As Decimal
        Get
            Return m_VolumeOfWICBusiness
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_VolumeOfWICBusiness, value) Then
                m_VolumeOfWICBusiness = value
                SetPageDirty(True)
                RaisePropertyChanged("VolumeOfWICBusiness")
            End If
        End Set
    End Property

    Public Property InappropiateVolumeChange As Decimal
        Get
            Return m_InappropiateVolumeChange
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_InappropiateVolumeChange, value) Then
                m_InappropiateVolumeChange = value
                SetPageDirty(True)
                ' The notification text must match the property name exactly, including its
                ' spelling, because bindings are matched to change notifications by name. Renaming
                ' the property without the string would stop views from refreshing.
                RaisePropertyChanged("InappropiateVolumeChange")
            End If
        End Set
    End Property

#End Region

#Region "Numeric Fields : Integer"

    ''' <summary>
    ''' Among the numbers in this region, only this value, the three probation day counts and the
    ''' two CMP percentages are whole numbers. The other thresholds and both maximum amounts are
    ''' Decimal and accept fractions.
    ''' </summary>
    Public Property VendorOpenInvestigationMaximumDays As Integer
        Get
            Return m_VendorOpenInvestigationMaximumDays
        End Get
        Set(ByVal value As Integer)
            If Not Equals(m_VendorOpenInvestigationMaximumDays, value) Then
                m_VendorOpenInvestigationMaximumDays = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorOpenInvestigationMaximumDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Decimal keeps the scale it was given. If 5 is stored and 5.00 is entered later, the guard
    ''' sees equal amounts, so the stored value stays 5 with no decimal places.
    ''' </summary>
    Public Property LargeIncreaseInVolumeOverTime As Decimal
        Get
            Return m_LargeIncreaseInVolumeOverTime
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargeIncreaseInVolumeOverTime, value) Then
                m_LargeIncreaseInVolumeOverTime = value
                SetPageDirty(True)
                RaisePropertyChanged("LargeIncreaseInVolumeOverTime")
            End If
        End Set
    End Property

    Public Property LargePercentOfGeographicAreaWICBusiness As Decimal
        Get
            Return m_LargePercentOfGeographicAreaWICBusiness
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargePercentOfGeographicAreaWICBusiness, value) Then
                m_LargePercentOfGeographicAreaWICBusiness = value
                SetPageDirty(True)
                RaisePropertyChanged("LargePercentOfGeographicAreaWICBusiness")
            End If
        End Set
    End Property

    Public Property LargeWICToTotalSalesRatio As Decimal
        Get
            Return m_LargeWICToTotalSalesRatio
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargeWICToTotalSalesRatio, value) Then
                m_LargeWICToTotalSalesRatio = value
                SetPageDirty(True)
                RaisePropertyChanged("LargeWICToTotalSalesRatio")
            End If
        End Set
    End Property

    Public Property HighWICToSNAPRatio As Decimal
        Get
            Return m_HighWICToSNAPRatio
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighWICToSNAPRatio, value) Then
                m_HighWICToSNAPRatio = value
                SetPageDirty(True)
                RaisePropertyChanged("HighWICToSNAPRatio")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each sales ratio is stored on its own. This one is neither computed from nor checked against
    ''' LargeWICToTotalSalesRatio or HighWICToSNAPRatio.
    ''' </summary>
    Public Property LargeWICPlusSNAPToTotalSalesRatio As Decimal
        Get
            Return m_LargeWICPlusSNAPToTotalSalesRatio
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_LargeWICPlusSNAPToTotalSalesRatio, value) Then
                m_LargeWICPlusSNAPToTotalSalesRatio = value
                SetPageDirty(True)
                RaisePropertyChanged("LargeWICPlusSNAPToTotalSalesRatio")
            End If
        End Set
    End Property

    Public Property MultipleParticipantComplaints As Decimal
        Get
            Return m_MultipleParticipantComplaints
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_MultipleParticipantComplaints, value) Then
                m_MultipleParticipantComplaints = value
                SetPageDirty(True)
                RaisePropertyChanged("MultipleParticipantComplaints")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Although it holds a count, this is a Decimal like the total beside it, so a fractional value
    ''' such as 1.5 is stored unchanged.
    ''' </summary>
    Public Property CountOfSalesOutsideServiceArea As Decimal
        Get
            Return m_CountOfSalesOutsideServiceArea
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_CountOfSalesOutsideServiceArea, value) Then
                m_CountOfSalesOutsideServiceArea = value
                SetPageDirty(True)
                RaisePropertyChanged("CountOfSalesOutsideServiceArea")
            End If
        End Set
    End Property

    Public Property TotalSalesOutsideServiceArea As Decimal
        Get
            Return m_TotalSalesOutsideServiceArea
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_TotalSalesOutsideServiceArea, value) Then
                m_TotalSalesOutsideServiceArea = value
                SetPageDirty(True)
                RaisePropertyChanged("TotalSalesOutsideServiceArea")
            End If
        End Set
    End Property

    Public Property HighHealthRiskRedemption As Decimal
        Get
            Return m_HighHealthRiskRedemption
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighHealthRiskRedemption, value) Then
                m_HighHealthRiskRedemption = value
                SetPageDirty(True)
                RaisePropertyChanged("HighHealthRiskRedemption")
            End If
        End Set
    End Property

    Public Property ConsecutiveCheckNumbers As Decimal
        Get
            Return m_ConsecutiveCheckNumbers
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_ConsecutiveCheckNumbers, value) Then
                m_ConsecutiveCheckNumbers = value
                SetPageDirty(True)
                RaisePropertyChanged("ConsecutiveCheckNumbers")
            End If
        End Set
    End Property

    Public Property ExcessiveNumberOfCheckErrors As Decimal
        Get
            Return m_ExcessiveNumberOfCheckErrors
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_ExcessiveNumberOfCheckErrors, value) Then
                m_ExcessiveNumberOfCheckErrors = value
                SetPageDirty(True)
                RaisePropertyChanged("ExcessiveNumberOfCheckErrors")
            End If
        End Set
    End Property

    Public Property RecordedInvestigations As Decimal
        Get
            Return m_RecordedInvestigations
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_RecordedInvestigations, value) Then
                m_RecordedInvestigations = value
                SetPageDirty(True)
                RaisePropertyChanged("RecordedInvestigations")
            End If
        End Set
    End Property

    Public Property NewVendor As Decimal
        Get
            Return m_NewVendor
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_NewVendor, value) Then
                m_NewVendor = value
                SetPageDirty(True)
                RaisePropertyChanged("NewVendor")
            End If
        End Set
    End Property

    Public Property MonitoringVisitIssues As Decimal
        Get
            Return m_MonitoringVisitIssues
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_MonitoringVisitIssues, value) Then
                m_MonitoringVisitIssues = value
                SetPageDirty(True)
                RaisePropertyChanged("MonitoringVisitIssues")
            End If
        End Set
    End Property

    Public Property VendorWithSanctions As Decimal
        Get
            Return m_VendorWithSanctions
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_VendorWithSanctions, value) Then
                m_VendorWithSanctions = value
                SetPageDirty(True)
                RaisePropertyChanged("VendorWithSanctions")
            End If
        End Set
    End Property

    Public Property HighShelfPricesInPeerGroup As Decimal
        Get
            Return m_HighShelfPricesInPeerGroup
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_HighShelfPricesInPeerGroup, value) Then
                m_HighShelfPricesInPeerGroup = value
                SetPageDirty(True)
                RaisePropertyChanged("HighShelfPricesInPeerGroup")
            End If
        End Set
    End Property

    Public Property MissedTraining As Decimal
        Get
            Return m_MissedTraining
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_MissedTraining, value) Then
                m_MissedTraining = value
                SetPageDirty(True)
                RaisePropertyChanged("MissedTraining")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The total is stored as entered and is not derived from the individual risk thresholds above.
    ''' Changing those thresholds leaves this value as it was.
    ''' </summary>
    Public Property TotalHighRiskAssessment As Decimal
        Get
            Return m_TotalHighRiskAssessment
        End Get
        Set(ByVal value As Decimal)

            If Not Equals(m_TotalHighRiskAssessment, value) Then
                m_TotalHighRiskAssessment = value
                SetPageDirty(True)
                RaisePropertyChanged("TotalHighRiskAssessment")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no value and is distinct from 0, so going from Nothing to 0, or back,
    ''' marks the page dirty.
    ''' </summary>
    Public Property FirstProbationAlertDays As Nullable(Of Integer)
        Get
            Return m_FirstProbationAlertDays
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If Not Equals(m_FirstProbationAlertDays, value) Then
                m_FirstProbationAlertDays = value
                SetPageDirty(True)
                RaisePropertyChanged("FirstProbationAlertDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' No ordering among the first alert, second alert and end days is enforced. Each is compared
    ''' and stored on its own, so a second alert earlier than the first is kept.
    ''' </summary>
    Public Property SecondProbationAlertDays As Nullable(Of Integer)
        Get
            Return m_SecondProbationAlertDays
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If Not Equals(m_SecondProbationAlertDays, value) Then
                m_SecondProbationAlertDays = value
                SetPageDirty(True)
                RaisePropertyChanged("SecondProbationAlertDays")
            End If
        End Set
    End Property

    Public Property ProbationEndDays As Nullable(Of Integer)
        Get
            Return m_ProbationEndDays
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If Not Equals(m_ProbationEndDays, value) Then
                m_ProbationEndDays = value
                SetPageDirty(True)
                RaisePropertyChanged("ProbationEndDays")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Turning this off leaves the three probation day values stored, because nothing here clears
    ''' them.
    ''' </summary>
    Public Property Probationable As Boolean
        Get
            Return m_Probationable
        End Get
        Set(ByVal value As Boolean)
            If Not Equals(m_Probationable, value) Then
                m_Probationable = value
                SetPageDirty(True)
                RaisePropertyChanged("Probationable")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These are kept as whole percentages and are not divided by 100 like the capacity targets
    ''' further down, so 10 is stored as 10.
    ''' </summary>
    Public Property MaxPercentCMPReduction As Integer
        Get
            Return m_MaxPercentCMPReduction
        End Get
        Set(ByVal value As Integer)
            If Not Equals(m_MaxPercentCMPReduction, value) Then
                m_MaxPercentCMPReduction = value
                SetPageDirty(True)
                RaisePropertyChanged("MaxPercentCMPReduction")
            End If
        End Set
    End Property

    ''' <summary>
    ''' As an Integer, this cannot hold a percentage such as 7.5, unlike the Decimal capacity
    ''' targets. No relation to MaxPercentCMPReduction is checked.
    ''' </summary>
    Public Property MaxPercentCMPIncrease As Integer
        Get
            Return m_MaxPercentCMPIncrease
        End Get
        Set(ByVal value As Integer)
            If Not Equals(m_MaxPercentCMPIncrease, value) Then
                m_MaxPercentCMPIncrease = value
                SetPageDirty(True)
                RaisePropertyChanged("MaxPercentCMPIncrease")
            End If
        End Set
    End Property

    Public Property IsLocalAgencyOfCMP As Boolean
        Get
            Return m_IsLocalAgencyOfCMP
        End Get
        Set(ByVal value As Boolean)
            If Not Equals(m_IsLocalAgencyOfCMP, value) Then
                m_IsLocalAgencyOfCMP = value
                SetPageDirty(True)
                RaisePropertyChanged("IsLocalAgencyOfCMP")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing ties this to MaxAmountPerViolation. A per-violation maximum larger than the
    ''' per-investigation one is stored as given.
    ''' </summary>
    Public Property MaxAmountPerInvestigation As Decimal
        Get
            Return m_MaxAmountPerInvestigation
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_MaxAmountPerInvestigation, value) Then
                m_MaxAmountPerInvestigation = value
                SetPageDirty(True)
                RaisePropertyChanged("MaxAmountPerInvestigation")
            End If
        End Set
    End Property

    Public Property MaxAmountPerViolation As Decimal
        Get
            Return m_MaxAmountPerViolation
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_MaxAmountPerViolation, value) Then
                m_MaxAmountPerViolation = value
                SetPageDirty(True)
                RaisePropertyChanged("MaxAmountPerViolation")
            End If
        End Set
    End Property

#End Region

    Public Property IsSanctionPoints As Boolean
        Get
            Return m_IsSanctionPoints
        End Get
        Set(ByVal value As Boolean)
            If Not Equals(m_IsSanctionPoints, value) Then
                m_IsSanctionPoints = value
                SetPageDirty(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' This month count is independent of the ViolationReviewPeriodDefinition selection, so
    ''' changing one does not touch the other.
    ''' </summary>
    Public Property ReviewPeriodMonths As Integer
        Get
            Return m_ReviewPeriodMonths
        End Get
        Set(ByVal value As Integer)

            If Not Equals(m_ReviewPeriodMonths, value) Then
                m_ReviewPeriodMonths = value
                SetPageDirty(True)
                RaisePropertyChanged("ReviewPeriodMonths")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing means no code is set and is distinct from 0. Because the value is held as a number,
    ''' a code written with a leading zero, such as 06, is stored as 6.
    ''' </summary>
    Public Property StateFipsCode As Nullable(Of Integer)
        Get
            Return m_StateFipsCode
        End Get
        Set(ByVal value As Nullable(Of Integer))

            If Not Equals(m_StateFipsCode, value) Then
                m_StateFipsCode = value
                SetPageDirty(True)
                RaisePropertyChanged("StateFipsCode")
            End If
        End Set
    End Property

    Public Property OnlineNutritionEducationLink As String
        Get
            Return m_OnlineNutritionEducationLink
        End Get
        Set(ByVal value As String)

            ' Strings compare ordinally and case-sensitively here, and Nothing differs from an
            ' empty string. Clearing the field after it was Nothing, or the reverse, therefore
            ' marks the page dirty.
            If Not Equals(m_OnlineNutritionEducationLink, value) Then
                m_OnlineNutritionEducationLink = value
                SetPageDirty(True)
                RaisePropertyChanged("OnlineNutritionEducationLink")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This threshold and SanctionPointLifetimeDays are stored independently of IsSanctionPoints.
    ''' Turning that flag off keeps both values.
    ''' </summary>
    Public Property SanctionPointDisqualificationThreshold As Integer
        Get
            Return m_SanctionPointDisqualificationThreshold
        End Get
        Set(ByVal value As Integer)

            If Not Equals(m_SanctionPointDisqualificationThreshold, value) Then
                m_SanctionPointDisqualificationThreshold = value
                SetPageDirty(True)
                RaisePropertyChanged("SanctionPointDisqualificationThreshold")
            End If
        End Set
    End Property

    Public Property SanctionPointLifetimeDays As Integer
        Get
            Return m_SanctionPointLifetimeDays
        End Get
        Set(ByVal value As Integer)

            If Not Equals(m_SanctionPointLifetimeDays, value) Then
                m_SanctionPointLifetimeDays = value
                SetPageDirty(True)
                RaisePropertyChanged("SanctionPointLifetimeDays")
            End If
        End Set
    End Property

    Public Property NumberOfDaysToAppeal As Integer
        Get
            Return m_NumberOfDaysToAppeal
        End Get
        Set(ByVal value As Integer)

            If Not Equals(m_NumberOfDaysToAppeal, value) Then
                m_NumberOfDaysToAppeal = value
                SetPageDirty(True)
                RaisePropertyChanged("NumberOfDaysToAppeal")
            End If
        End Set
    End Property

    Public Property ContractExpirationExpiresViolations As Boolean
        Get
            Return m_ContractExpirationExpiresViolations
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_ContractExpirationExpiresViolations, value) Then
                m_ContractExpirationExpiresViolations = value
                SetPageDirty(True)
                RaisePropertyChanged("ContractExpirationExpiresViolations")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The parameter omits ByVal, which is the Visual Basic default, so the setter behaves like the
    ''' others.
    ''' </summary>
    Public Property IsNonWicAppointmentType As Boolean
        Get
            Return m_IsNonWicAppointmentType
        End Get
        Set(value As Boolean)

            If Not Equals(m_IsNonWicAppointmentType, value) Then
                m_IsNonWicAppointmentType = value
                SetPageDirty(True)
                RaisePropertyChanged("IsNonWicAppointmentType")
            End If
        End Set
    End Property

    Public Property EnablePendingList As Boolean
        Get
            Return m_EnablePendingList
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_EnablePendingList, value) Then
                m_EnablePendingList = value
                SetPageDirty(True)
            End If
        End Set
    End Property


#Region "Lookups"
    ''' <summary>
    ''' The selected definition is compared with the lookup type's Equals. It is not checked against
    ''' ViolationReviewPeriodDefinitions, so a selection outside the current list is stored as
    ''' given.
    ''' </summary>
    Public Property ViolationReviewPeriodDefinition As Lookup.ViolationReviewPeriodDefinition
        Get
            Return m_ViolationReviewPeriodDefinition
        End Get
        Set(ByVal value As Lookup.ViolationReviewPeriodDefinition)
            If Not Equals(m_ViolationReviewPeriodDefinition, value) Then
                m_ViolationReviewPeriodDefinition = value
                SetPageDirty(True)
                RaisePropertyChanged("ViolationReviewPeriodDefinition")
            End If
        End Set
    End Property

    Public Property ViolationReviewPeriodDefinitions As IList(Of Lookup.ViolationReviewPeriodDefinition)
        Get
            Return m_ViolationReviewPeriodDefinitions
        End Get
        Set(ByVal value As IList(Of Lookup.ViolationReviewPeriodDefinition))
            ' A list compares by reference unless its type overrides Equals. Assigning a new
            ' list with the same items therefore marks the page dirty, while changing items
            ' inside the current list does neither.
            If Not Equals(m_ViolationReviewPeriodDefinitions, value) Then
                m_ViolationReviewPeriodDefinitions = value
                SetPageDirty(True)
                RaisePropertyChanged("ViolationReviewPeriodDefinitions")
            End If
        End Set
    End Property

    Public Property MultipleDisqualificationsImplementation As Lookup.MultipleDisqualificationsImplementation
        Get
            Return m_MultipleDisqualificationsImplementation
        End Get
        Set(ByVal value As Lookup.MultipleDisqualificationsImplementation)
            ' Nothing is accepted here, and switching between Nothing and a value always counts as
            ' a change that marks the page dirty.
            If Not Equals(m_MultipleDisqualificationsImplementation, value) Then
                m_MultipleDisqualificationsImplementation = value
                SetPageDirty(True)
                RaisePropertyChanged("MultipleDisqualificationsImplementation")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike ForcePayVoidReasons, assigning this list counts as an edit. Any different list
    ''' instance marks the page dirty, whoever assigns it.
    ''' </summary>
    Public Property MultipleDisqualificationsImplementations As IList(Of Lookup.MultipleDisqualificationsImplementation)
        Get
            Return m_MultipleDisqualificationsImplementations
        End Get
        Set(ByVal value As IList(Of Lookup.MultipleDisqualificationsImplementation))
            If Not Equals(m_MultipleDisqualificationsImplementations, value) Then
                m_MultipleDisqualificationsImplementations = value
                SetPageDirty(True)
                RaisePropertyChanged("MultipleDisqualificationsImplementations")
            End If
        End Set
    End Property

#End Region

#Region "Governance_Capacity Thresholds"

    ''' <summary>
    ''' The value is stored as a fraction and shown as a percentage: the getter multiplies by
    ''' 100 and the setter divides by 100. For example, entering 12.5 stores 0.125 and reads
    ''' back as 12.5. Decimal division by 100 is exact for ordinary inputs, so the value
    ''' round-trips without drift.
    ''' </summary>
    Public Property TargetFoodExpensePercent As Decimal
        Get
            ' Decimal multiplication adds the scales, so a stored 0.125 reads back as 12.500. That
            ' equals 12.5 in value but carries three decimal places into any view that shows the
            ' raw number.
            Return m_TargetFoodExpensePercent * 100
        End Get
        Set(ByVal value As Decimal)
            ' The comparison uses the scaled value, so entering the displayed number again
            ' does not mark the page dirty. Anything that reads the backing field gets the
            ' fraction, not the percentage.
            If Not Equals(m_TargetFoodExpensePercent, value / 100) Then
                ' The division runs twice, once for the comparison and once for the store, and
                ' both give the same result, so the stored value is exactly the one compared.
                ' Entries below 0 or above 100 are scaled the same way, so 150 stores 1.5.
                m_TargetFoodExpensePercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("TargetFoodExpensePercent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' The food and NSA targets are not required to add up to 100. Each is scaled and stored on its
    ''' own.
    ''' </summary>
    Public Property TargetNsaAdminPercent As Decimal
        Get
            Return m_TargetNsaAdminPercent * 100
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_TargetNsaAdminPercent, value / 100) Then
                m_TargetNsaAdminPercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("TargetNsaAdminPercent")
            End If
        End Set
    End Property

    Public Property TargetNsaNutEdPercent As Decimal
        Get
            Return m_TargetNsaNutEdPercent * 100
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_TargetNsaNutEdPercent, value / 100) Then
                m_TargetNsaNutEdPercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("TargetNsaNutEdPercent")
            End If
        End Set
    End Property

    Public Property TargetNsaBreastfeedingPercent As Decimal
        Get
            Return m_TargetNsaBreastfeedingPercent * 100
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_TargetNsaBreastfeedingPercent, value / 100) Then
                m_TargetNsaBreastfeedingPercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("TargetNsaBreastfeedingPercent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This value is scaled like the other targets. For example, 125 stores 1.25 and reads back as
    ''' 125.00.
    ''' </summary>
    Public Property TargetStateToFederalParticipantCostPercent As Decimal
        Get
            Return m_TargetStateToFederalParticipantCostPercent * 100
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_TargetStateToFederalParticipantCostPercent, value / 100) Then
                m_TargetStateToFederalParticipantCostPercent = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("TargetStateToFederalParticipantCostPercent")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Switching this flag leaves the three NSA target percentages stored either way, because
    ''' nothing here clears or recomputes them.
    ''' </summary>
    Public Property NsaBreakout As Boolean
        Get
            Return m_NsaBreakout
        End Get
        Set(ByVal value As Boolean)

            If Not Equals(m_NsaBreakout, value) Then
                m_NsaBreakout = value
                SetPageDirty(True)
                RaisePropertyChanged("NsaBreakout")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Turning this off keeps RegionalAreaName. The name is stored and compared whether or not the
    ''' flag is set.
    ''' </summary>
    Public Property UseRegionalArea As Boolean
        Get
            Return m_UseRegionalArea
        End Get
        Set(value As Boolean)
            If Not Equals(m_UseRegionalArea, value) Then
                m_UseRegionalArea = value
                SetPageDirty(True)
                RaisePropertyChanged("UseRegionalArea")
            End If
        End Set
    End Property

    Public Property RegionalAreaName As String
        Get
            Return m_RegionalAreaName
        End Get
        Set(value As String)
            ' This uses the same string comparison as OnlineNutritionEducationLink, so a
            ' change in letter case alone marks the page dirty.
            If Not Equals(m_RegionalAreaName, value) Then
                m_RegionalAreaName = value
                SetPageDirty(True)
                RaisePropertyChanged("RegionalAreaName")
            End If
        End Set
    End Property

    Public Property CaseloadAllocateDirectToClinic As Boolean
        Get
            Return m_CaseloadAllocateDirectToClinic
        End Get
        Set(ByVal value As Boolean)
            If Not Equals(m_CaseloadAllocateDirectToClinic, value) Then
                m_CaseloadAllocateDirectToClinic = value
                SetPageDirty(True)
                RaisePropertyChanged("CaseloadAllocateDirectToClinic")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This uses the same fraction-versus-percentage scaling as the target percentages above,
    ''' so entering 80 stores 0.8. No ordering between the low and high thresholds is enforced
    ''' here.
    ''' </summary>
    Public Property NCCaseloadCalculationLowThreshold As Decimal
        Get
            Return m_NCCaseloadCalculationLowThreshold * 100
        End Get
        Set(ByVal value As Decimal)
            If Not Equals(m_NCCaseloadCalculationLowThreshold, value / 100) Then
                m_NCCaseloadCalculationLowThreshold = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("NCCaseloadCalculationLowThreshold")
            End If
        End Set
    End Property

    Public Property NCCaseloadCalculationHighThreshold As Decimal
        Get
            Return m_NCCaseloadCalculationHighThreshold * 100
        End Get
        Set(ByVal value As Decimal)
            ' Values above 100 are not capped. For example, 120 stores 1.2 and reads back as
            ' 120.0.
            If Not Equals(m_NCCaseloadCalculationHighThreshold, value / 100) Then
                m_NCCaseloadCalculationHighThreshold = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("NCCaseloadCalculationHighThreshold")
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is a multiplier, yet it is scaled like the thresholds: entering 150 stores 1.5 and
    ''' entering 100 stores 1. Code that uses the backing field sees the plain factor.
    ''' </summary>
    Public Property NCCaseloadCalculationLowMultiplier As Decimal
        Get
            Return m_NCCaseloadCalculationLowMultiplier * 100
        End Get
        Set(ByVal value As Decimal)
            ' Because the setter always divides by 100, entering 1 stores 0.01, a factor of one
            ' hundredth. Entering 0 stores 0 and reads back as 0.
            If Not Equals(m_NCCaseloadCalculationLowMultiplier, value / 100) Then
                m_NCCaseloadCalculationLowMultiplier = value / 100
                SetPageDirty(True)
                RaisePropertyChanged("NCCaseloadCalculationLowMultiplier")
            End If
        End Set
    End Property

#End Region

End Class
