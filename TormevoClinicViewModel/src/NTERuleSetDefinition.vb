' Backs a dialog for creating or editing an NTE rule. The parameterless constructor loads the
' algorithm list for a new rule, while the ID-taking constructor loads an existing rule into the
' bound properties and then clears the dirty flag. Property setters validate as values change and
' set PageIsDirty, and selecting a non-null algorithm recomputes the flag behind all six
' Is...Enabled properties. OnSave runs CheckPreSaveValidation and, only when IsValid, copies the
' fields into the NTERule instance, saves it through AddOrUpdateNteRule, closes the popup and
' raises RuleSaved, while OnCancel either raises a cancel event for a dirty page or closes the
' popup.
Imports Tormevo.Framework
Imports Tormevo.Logging
Imports Tormevo.Service.Common
Imports Tormevo.Framework.Utility
Imports Tormevo.Model
Imports Tormevo.Model.Lookup
Imports Tormevo.ExportServices
Imports Tormevo.Common.Utility
Imports System
Imports System.Data.SqlTypes

Public Class NTERuleSetDefinition
    Inherits ViewModelBase
    Public Event RuleSaved()
    Public Event OnCancelNTERuleSetDefinition()

    Private m_RuleName As String
    Private m_MinimumCount As Integer?
    Private m_Span As Integer?
    Private m_AlgorithmValue As Decimal?

    Private m_NTEAlgorithms As New List(Of NTEAlgorithm)
    Private m_SelectedNTEAlgorithm As NTEAlgorithm
    Private m_SelectedNTEAlgorithmName As String
    ''' <summary>
    ''' Receives the form values on save; it starts as a fresh NTERule, so in create mode its ID
    ''' comes from the value AddOrUpdateNteRule returns.
    ''' </summary>
    Private m_NTERule As New NTERule()
    Private m_ShowPopup As Boolean
    Private m_IsPopupResultValid As Boolean

    ''' <summary>
    ''' Non-null only in edit mode; its presence chooses update over create in OnSave and turns off
    ''' name validation in the RuleName setter.
    ''' </summary>
    Private m_NTERuleSetToEdit As NTERule
    Private m_IsNameReadOnly As Boolean = False
    Private m_NotIsMARRuleSet As Boolean
    Private m_NotIsFITypeAndBroadbandMax As Boolean
    Private m_IsFITypeRule As Boolean
    ''' <summary>
    ''' New-rule mode: the name and no-selection fields start enabled, and no existing rule is
    ''' loaded, so OnSave takes the create path.
    ''' </summary>
    Public Sub New()
        NOTIsMARRuleSet = True
        NotIsFITypeAndBroadbandMax = True
        Initialize()
    End Sub
    Public Sub New(NTERuleSetID As Integer, IsFITypeRule As Boolean)
        ' Rule ID 1 turns NOTIsMARRuleSet off, which disables the name and no-selection fields
        ' through IsNameEnabled and IsNoSelectionEnabled.
        NOTIsMARRuleSet = If(NTERuleSetID = 1, False, True)
        m_IsFITypeRule = IsFITypeRule
        InitializeAllFields(NTERuleSetID)
        IsNameReadOnly = True
        ' Loading the fields goes through setters that mark the page dirty, so the flag is reset
        ' last and a freshly opened edit counts as unchanged for OnCancel.
        PageIsDirty = False
    End Sub
    Private Sub Initialize()

        NTEAlgorithms = (NTEAlgorithm.GetAllNTEAlgorithms())


    End Sub
    ''' <summary>
    ''' If GetNteRule returns Nothing, or no algorithm matches, nothing sets
    ''' NotIsFITypeAndBroadbandMax in this mode, so it keeps its default False and every
    ''' Is...Enabled property reads False.
    ''' </summary>
    Private Sub InitializeAllFields(NTERuleSetID As Integer)
        NTERuleSetToEdit = NTERule.GetNteRule(NTERuleSetID)

        If Not NTERuleSetToEdit Is Nothing Then
            Initialize()
            RuleName = NTERuleSetToEdit.Name

            Dim matchingAlgorithms = From _NTEAlgorithm In NTEAlgorithms Where _NTEAlgorithm.ID = NTERuleSetToEdit.NTEAlgorithmID Select _NTEAlgorithm

            ' The SelectedNTEAlgorithm setter clears AlgorithmValue for any ID other than 4, which
            ' is why AlgorithmValue is loaded only after the algorithm is assigned.
            SelectedNTEAlgorithm = matchingAlgorithms.FirstOrDefault()

            If Not SelectedNTEAlgorithm Is Nothing Then
                ''Disable the Name & DA50 fields. when IsFITypeRule and selected NTE as (broad band maximum option is selected as 4).
                NotIsFITypeAndBroadbandMax = Not (m_IsFITypeRule And Not SelectedNTEAlgorithm Is Nothing And SelectedNTEAlgorithm.ID = 4)
            End If


            AlgorithmValue = NTERuleSetToEdit.AlgorithmFactor
            MinimumCount = NTERuleSetToEdit.MinimumCountToAutomaticallyAccept
        End If
    End Sub

    ''' <summary>
    ''' Validation runs first; the .Value reads below throw if AlgorithmValue or MinimumCount is
    ''' empty, so they are reached only after IsValid is True following the checks that add errors
    ''' for missing values.
    ''' </summary>
    Private Sub OnSave(ByVal param As Object)
        ClearAllValidationErrors()
        CheckPreSaveValidation()

        If IsValid = True Then
            If Not NTERule Is Nothing Then
                NTERule.Name = RuleName
                NTERule.ActiveDate = TormevoDate.Today
                NTERule.NTEAlgorithmID = SelectedNTEAlgorithm.ID
                NTERule.AlgorithmFactor = AlgorithmValue.Value
                ' Data input, span and alert threshold do not come from the form: the first NTE
                ' data input's ID is used (First throws if there are none) and both numbers are
                ' fixed at 1.
                NTERule.NTEDataInputID = NTEDataInput.GetAllNTEDataInputs.First.ID
                NTERule.SpanInDays = 1
                NTERule.MinimumCountToAutomaticallyAccept = MinimumCount.Value
                NTERule.AlertPercentageThreshold = 1

                ' Edit mode reuses the loaded rule's ID so the call updates that rule; create mode
                ' stores the ID returned by AddOrUpdateNteRule on the NTERule instance.
                If Not NTERuleSetToEdit Is Nothing Then
                    NTERule.ID = NTERuleSetToEdit.ID
                    NTERule.AddOrUpdateNteRule(NTERule)
                    PostStatusMessage("NTE Rule Set Updated Successfully")
                Else
                    NTERule.ID = NTERule.AddOrUpdateNteRule(NTERule)
                    PostStatusMessage("NTE Rule Set Created Successfully")
                End If

                ' Clearing the dirty flag before closing means a later cancel takes the plain
                ' close branch in OnCancel.
                PageIsDirty = False
                ShowPopup = False
                RaiseEvent RuleSaved()
            End If
        Else
            ' On failure nothing is saved, and the popup stays open with the error summary shown.
            IsValidationErrorSummaryVisible = True
        End If
    End Sub

    ''' <summary>
    ''' A dirty page raises OnCancelNTERuleSetDefinition and leaves the popup open for the handler;
    ''' an unchanged page simply closes it.
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        If PageIsDirty = True Then
            RaiseEvent OnCancelNTERuleSetDefinition()
        Else
            ShowPopup = False

        End If
    End Sub

    Private Sub ClearAllFields()
        AlgorithmValue = Nothing
        MinimumCount = Nothing
        RuleName = Nothing
        SelectedNTEAlgorithm = Nothing
        SelectedNTEAlgorithmName = Nothing

    End Sub

#Region "Properties"

#Region "NTE Rule Properties"
    ''' <summary>
    ''' Flag to describe if the rule is intended for MAR
    ''' </summary>
    Public Property NOTIsMARRuleSet As Boolean
        Get
            Return m_NotIsMARRuleSet
        End Get
        Set(value As Boolean)
            m_NotIsMARRuleSet = value
            RaisePropertyChanged("NOTIsMARRuleSet")
        End Set
    End Property

    ''' <summary>
    ''' Flag for true when Type is "FI" and NTE as "Broad band maximum" options is selected.
    ''' </summary>
    Public Property NotIsFITypeAndBroadbandMax As Boolean
        Get
            Return m_NotIsFITypeAndBroadbandMax
        End Get
        Set(value As Boolean)
            ' The Is...Enabled properties are computed from this flag, so its setter raises change
            ' notifications for them as well; IsNameEnabled and IsNoSelectionEnabled also depend
            ' on NOTIsMARRuleSet.
            m_NotIsFITypeAndBroadbandMax = value
            RaisePropertyChanged("NotIsFITypeAndBroadbandMax", "IsNameEnabled", "IsMinimumCountEnabled", "IsNoSelectionEnabled", "IsPercentageThresholdEnabled", "IsInputOptionEnabled", "IsSpanInDaysEnabled")
        End Set
    End Property
    ''' <summary>
    ''' Set True only by the edit constructor; the private setter raises no change notification.
    ''' </summary>
    Public Property IsNameReadOnly As Boolean
        Get
            Return m_IsNameReadOnly
        End Get
        Private Set(value As Boolean)
            m_IsNameReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the current system configuration on each get; assignments are accepted and discarded.
    ''' </summary>
    Public Property IsDedicatedAbove50PctPeerGroup As Boolean
        Get
            Return SystemConfiguration.Current.IsDedicatedAbove50PctPeerGroup
        End Get
        Set(value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Chooses the hidden MAR peer group when the dedicated-above-50% setting is off, otherwise the
    ''' dedicated peer group, and returns an empty string when GetPeerGroup finds none.
    ''' </summary>
    Public ReadOnly Property DedicatedPeerGroupName As String
        Get
            Dim peerGroup As PeerGroup

            If SystemConfiguration.Current.IsDedicatedAbove50PctPeerGroup = False Then
                peerGroup = PeerGroup.GetPeerGroup(SystemConfiguration.Current.HiddenMARPeerGroupID)
            Else
                peerGroup = PeerGroup.GetPeerGroup(SystemConfiguration.Current.DedicatedAbove50PctPeerGroupID)
            End If
            If peerGroup Is Nothing Then
                Return String.Empty
            End If
            Return peerGroup.Name
        End Get
    End Property
    ''' <summary>
    ''' Wording follows the same configuration flag as DedicatedPeerGroupName: Designated when it is
    ''' False, Dedicated when True.
    ''' </summary>
    Public ReadOnly Property DedicatedPeerGroupNameHeader As String
        Get
            If SystemConfiguration.Current.IsDedicatedAbove50PctPeerGroup = False Then
                Return "Designated Above 50% Peer Group"
            End If
            Return "Dedicated Above 50% Peer Group"
        End Get
    End Property

    Public Property NTERuleSetToEdit As NTERule
        Get
            Return m_NTERuleSetToEdit
        End Get
        Set(value As NTERule)
            m_NTERuleSetToEdit = value
        End Set
    End Property

    Public Property ShowPopup As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            m_ShowPopup = value
            Me.RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Public Property IsPopupResultValid As Boolean
        Get
            Return m_IsPopupResultValid
        End Get
        Set(ByVal value As Boolean)
            m_IsPopupResultValid = value
            Me.RaisePropertyChanged("IsPopupResultValid")
        End Set
    End Property

    Public Property NTERule As NTERule
        Get
            Return m_NTERule
        End Get
        Set(ByVal value As NTERule)
            m_NTERule = value
        End Set
    End Property
    Public Property AlgorithmValue As Decimal?
        Get
            Return m_AlgorithmValue
        End Get
        Set(ByVal value As Decimal?)
            m_AlgorithmValue = value
            CheckPreSaveValidation()
            RaisePropertyChanged("AlgorithmValue")
        End Set
    End Property
    Public Property Span As Integer?
        Get
            Return m_Span
        End Get
        Set(ByVal value As Integer?)
            m_Span = value
            Validate("Span")
            PageIsDirty = True
        End Set
    End Property

    Public Property MinimumCount As Integer?
        Get
            Return m_MinimumCount
        End Get
        Set(ByVal value As Integer?)
            m_MinimumCount = value
            Validate("MinimumCount")
            PageIsDirty = True
        End Set
    End Property

    Public Property RuleName As String
        Get
            Return m_RuleName
        End Get
        Set(ByVal value As String)
            m_RuleName = value
            PageIsDirty = True
            If Not NTERuleSetToEdit Is Nothing Then
                'skip validation if the selected Rule is being edited
            Else
                Validate("RuleName")
            End If
        End Set
    End Property

    Public Property NTEAlgorithms As List(Of NTEAlgorithm)
        Get
            Return m_NTEAlgorithms
        End Get
        Set(ByVal value As List(Of NTEAlgorithm))
            m_NTEAlgorithms = value
        End Set
    End Property

    Public Property SelectedNTEAlgorithm As NTEAlgorithm
        Get
            Return m_SelectedNTEAlgorithm
        End Get
        Set(ByVal value As NTEAlgorithm)
            m_SelectedNTEAlgorithm = value
            SelectedNTEAlgorithmName = If(m_SelectedNTEAlgorithm IsNot Nothing, m_SelectedNTEAlgorithm.Name, "No Selection")

            ' Example: with m_IsFITypeRule True, choosing ID 4 sets NotIsFITypeAndBroadbandMax
            ' False and keeps AlgorithmValue, while choosing ID 2 sets it True and clears
            ' AlgorithmValue, which itself reruns validation; a Nothing selection shows "No
            ' Selection" and leaves both untouched.
            If m_SelectedNTEAlgorithm IsNot Nothing Then
                ''Disable the Name field and Dedicat50p& if options as  Type "FI" and NTE as "Broad band maximum" options is selected.
                NotIsFITypeAndBroadbandMax = Not (m_IsFITypeRule And SelectedNTEAlgorithm.ID = 4)

                If SelectedNTEAlgorithm.ID <> 4 Then
                    AlgorithmValue = Nothing
                End If
            End If

            CheckPreSaveValidation()
            RaisePropertyChanged("SelectedNTEAlgorithm")
            PageIsDirty = True
        End Set
    End Property

    Public Property SelectedNTEAlgorithmName As String
        Get
            Return m_SelectedNTEAlgorithmName
        End Get
        Set(ByVal value As String)
            m_SelectedNTEAlgorithmName = value
            RaisePropertyChanged("SelectedNTEAlgorithmName")
            PageIsDirty = True
        End Set
    End Property

    ''' <summary>
    ''' Enabled only when the rule is not rule set 1 and the FI-type plus algorithm 4 combination is
    ''' not active; IsNoSelectionEnabled uses the same condition.
    ''' </summary>
    Public ReadOnly Property IsNameEnabled As Boolean
        Get
            Return NOTIsMARRuleSet And NotIsFITypeAndBroadbandMax
        End Get
    End Property


    ''' <summary>
    ''' This and the remaining Is...Enabled properties depend only on NotIsFITypeAndBroadbandMax.
    ''' </summary>
    Public ReadOnly Property IsMinimumCountEnabled As Boolean
        Get
            Return NotIsFITypeAndBroadbandMax
        End Get
    End Property


    Public ReadOnly Property IsNoSelectionEnabled As Boolean
        Get
            Return NOTIsMARRuleSet And NotIsFITypeAndBroadbandMax
        End Get
    End Property


    Public ReadOnly Property IsPercentageThresholdEnabled As Boolean
        Get
            Return NotIsFITypeAndBroadbandMax
        End Get
    End Property


    Public ReadOnly Property IsInputOptionEnabled As Boolean
        Get
            Return NotIsFITypeAndBroadbandMax
        End Get
    End Property


    Public ReadOnly Property IsSpanInDaysEnabled As Boolean
        Get
            Return NotIsFITypeAndBroadbandMax
        End Get
    End Property
#End Region

#Region "Commands"

    ''' <summary>
    ''' A new RelayCommand is created on each read of the property.
    ''' </summary>
    Public ReadOnly Property OnSaveCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnSave)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As System.Windows.Input.ICommand
        Get
            Return New RelayCommand(AddressOf Me.OnCancel)
        End Get
    End Property

#End Region

#End Region

#Region "Validation"
    ''' <summary>
    ''' Errors are cleared first and then rebuilt only for fields that HasBeenValidated reports as
    ''' not yet validated. MinimumCount and RuleName are checked by reassigning their own values so
    ''' their setters run Validate, which also marks the page dirty; RaisePropertyChanged is then
    ''' called with no property name.
    ''' </summary>
    Public Overrides Sub CheckPreSaveValidation()
        ClearAllValidationErrors()

        If Not HasBeenValidated("AlgorithmValue") Then
            Validate("AlgorithmValue")
        End If

        If Not HasBeenValidated("MinimumCount") Then
            MinimumCount = m_MinimumCount
        End If

        If Not HasBeenValidated("RuleName") Then
            RuleName = m_RuleName
        End If

        If Not HasBeenValidated("SelectedNTEAlgorithm") Then
            Validate("SelectedNTEAlgorithm")
        End If

        RaisePropertyChanged()
    End Sub

    ''' <summary>
    ''' Clears the named property's errors and re-adds one only if its rule still fails; a name with
    ''' no branch here, such as "Span", ends up with no errors.
    ''' </summary>
    Public Sub Validate(ByVal propertyName As String)
        ClearValidationErrors(propertyName)

        If String.Equals(propertyName, "AlgorithmValue") Then
            If AlgorithmValue Is Nothing Then
                AddValidationError(propertyName, StringTable.Food.NTECalculation.ValidationErrorMessages.AlgorithmValueNotProvided, MessageType.Erratum)
            End If
        End If

        If String.Equals(propertyName, "MinimumCount") Then
            If Not MinimumCount.HasValue Then
                AddValidationError(propertyName, StringTable.Food.NTECalculation.ValidationErrorMessages.MinimumCountNotProvided, MessageType.Erratum)
            End If
        End If

        If String.Equals(propertyName, "RuleName") Then
            ' An empty or Nothing name gets the required-name message; otherwise a True result
            ' from NTERule.CheckNTERuleName adds the name-exists message, so at most one RuleName
            ' error is added per call.
            If String.IsNullOrEmpty(RuleName) Then
                AddValidationError(propertyName, StringTable.Food.NTECalculation.ValidationErrorMessages.RuleNameNotProvided, MessageType.Erratum)
            ElseIf NTERule.CheckNTERuleName(RuleName) Then
                AddValidationError(propertyName, StringTable.Food.NTECalculation.ValidationErrorMessages.NTERuleNameExist, MessageType.Erratum)
            End If
        End If

        If String.Equals(propertyName, "SelectedNTEAlgorithm") Then
            If SelectedNTEAlgorithm Is Nothing Then
                AddValidationError(propertyName, StringTable.Food.NTECalculation.ValidationErrorMessages.SelectedNTEAlgorithmNotProvided, MessageType.Erratum)
            End If
        End If

    End Sub
#End Region

End Class
