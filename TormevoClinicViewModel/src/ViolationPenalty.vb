''' <summary>
''' Edits one occurrence of a penalty for a violation: fine, disqualification period, sanction
''' points and several yes/no measures, all stored in a wrapped Model.ViolationPenalty. Each
''' value-setting property writes the model, marks the parent ViolationDefinition's page dirty and
''' raises notifications. Each numeric value is paired with a tri-state "populated" flag and a
''' "required" flag. The numeric setter derives the populated flag from the value, and setting the
''' flag to False clears the value. The flag getters derive it lazily from the model the first time
''' and resynchronize the required flag on every read.
''' </summary>
Public Class ViolationPenalty
    Inherits ViewModelBase

    Private m_ViolationPenaltyModel As Model.ViolationPenalty
    ''' <summary>
    ''' Receives PageIsDirty = True from every setter that changes a penalty value, including the
    ''' indirect writes made when a populated flag clears its value.
    ''' </summary>
    Private m_UIParent As ViolationDefinition
    Private m_Occurrence As Int32
    Private m_IsDeleteButtonVisible As Boolean
    ''' <summary>
    ''' Nothing means "not yet derived"; the matching getter fills it from the model value on first
    ''' read.
    ''' </summary>
    Private m_IsFinePopulated As Nullable(Of Boolean)
    Private m_AdministrativeFineRequired As Boolean
    Private m_IsDisqualificationPeriodPopulatedChangedOnce As Boolean
    Private m_IsDisqualificationPeriodPopulated As Nullable(Of Boolean)
    Private m_DisqualificationPeriodRequired As Boolean
    Private m_IsSanctionPointsPopulated As Nullable(Of Boolean)
    Private m_SanctionRequired As Boolean
    Private m_WarningLetter As Nullable(Of Boolean)
    Private m_MandatoryTraining As Nullable(Of Boolean)
    Private m_PermanentDisqualification As Nullable(Of Boolean)
    Private m_IsAllowCMP As Boolean


    Public Sub New()
        m_ViolationPenaltyModel = New Model.ViolationPenalty
    End Sub

    Public Sub New(UIParent As ViolationDefinition)
        Me.New()
        m_UIParent = UIParent
    End Sub

    Public Sub New(ViolationPenaltyModel As Model.ViolationPenalty)
        m_ViolationPenaltyModel = ViolationPenaltyModel
    End Sub

    Public Sub New(ViolationPenaltyModel As Model.ViolationPenalty, UIParent As ViolationDefinition)
        Me.New(ViolationPenaltyModel)
        m_UIParent = UIParent
    End Sub


    Public ReadOnly Property ID As Int32
        Get
            Return m_ViolationPenaltyModel.ViolationID
        End Get
    End Property

    Public Property Occurrence As Int32
        Get
            Return m_ViolationPenaltyModel.Occurrence
        End Get
        Set(value As Int32)
            m_ViolationPenaltyModel.Occurrence = value
            ' OccurrenceLabel is computed from Occurrence, so both names are notified, e.g.
            ' Occurrence 2 shows "Occurrence 2".
            Me.RaisePropertyChanged("Occurrence", "OccurrenceLabel")
        End Set
    End Property

    Public ReadOnly Property OccurrenceLabel As String
        Get
            Return ("Occurrence " & Me.Occurrence.ToString)
        End Get
    End Property

    Public Property IsDeleteButtonVisible As Boolean
        Get
            Return m_IsDeleteButtonVisible
        End Get
        Set(value As Boolean)
            m_IsDeleteButtonVisible = value
            Me.RaisePropertyChanged("IsDeleteButtonVisible")
        End Set
    End Property


    Public Property Fine As Decimal?
        Get
            Return m_ViolationPenaltyModel.Fine
        End Get
        Set(value As Decimal?)
            m_ViolationPenaltyModel.Fine = value
            m_UIParent.PageIsDirty = True

            ' A Nothing value makes the comparison Nothing, which If treats as False: Nothing or 0
            ' gives False, 25.5 gives True.
            m_IsFinePopulated = If(value > 0, True, False)

            Me.RaisePropertyChanged("Fine", "IsFinePopulated")
        End Set
    End Property

    Public Property IsFinePopulated As Nullable(Of Boolean)
        Get
            If m_IsFinePopulated Is Nothing Then
                ' First read derives the flag from the stored fine, so a loaded model with Fine 40
                ' reports populated without any setter having run.
                m_IsFinePopulated = If(Me.Fine IsNot Nothing AndAlso Me.Fine > 0, True, False)
            End If

            ' Required is resynchronized through its property on each read, so binding to
            ' IsFinePopulated also raises AdministrativeFineRequired notifications.
            If Not m_IsFinePopulated Then
                Me.AdministrativeFineRequired = False
            Else
                Me.AdministrativeFineRequired = True
            End If

            Return m_IsFinePopulated
        End Get
        Set(value As Nullable(Of Boolean))
            m_IsFinePopulated = value

            If Not value Then
                ' Goes through the Fine setter, which marks the page dirty and sets the backing
                ' flag to False again.
                Me.Fine = Nothing
                Me.AdministrativeFineRequired = False
            Else
                Me.AdministrativeFineRequired = True
            End If

            Me.RaisePropertyChanged("Fine", "IsFinePopulated", "AdministrativeFineRequired")
        End Set
    End Property

    Public Property AdministrativeFineRequired As Boolean
        Get
            Return m_AdministrativeFineRequired
        End Get
        Set(value As Boolean)
            m_AdministrativeFineRequired = value
            Me.RaisePropertyChanged("AdministrativeFineRequired")
        End Set
    End Property

    Public Property DisqualificationPeriod As Nullable(Of Integer)
        Get
            Return m_ViolationPenaltyModel.DisqualificationPeriod
        End Get
        Set(value As Nullable(Of Integer))
            m_ViolationPenaltyModel.DisqualificationPeriod = value
            m_UIParent.PageIsDirty = True

            ' Uses the property setter, not the field, so a value of 0 or Nothing also clears the
            ' required flag and IsAllowCMP via the branch below.
            IsDisqualificationPeriodPopulated = If(value > 0, True, False)

            Me.RaisePropertyChanged("DisqualificationPeriod", "IsDisqualificationPeriodPopulated")
        End Set
    End Property

    Public Property IsDisqualificationPeriodPopulated As Nullable(Of Boolean)
        Get
            If m_IsDisqualificationPeriodPopulated Is Nothing Then
                m_IsDisqualificationPeriodPopulated = If(Me.DisqualificationPeriod IsNot Nothing AndAlso Me.DisqualificationPeriod > 0, True, False)
            End If

            ' Unlike the fine getter, this writes the backing field directly, so no
            ' DisqualificationPeriodRequired notification comes from a read.
            If Not m_IsDisqualificationPeriodPopulated Then
                Me.m_DisqualificationPeriodRequired = False
            Else
                Me.m_DisqualificationPeriodRequired = True
            End If

            Return m_IsDisqualificationPeriodPopulated
        End Get
        Set(value As Nullable(Of Boolean))
            Dim PreviousValue As Nullable(Of Boolean) = m_IsDisqualificationPeriodPopulated
            m_IsDisqualificationPeriodPopulated = value

            ' A Nothing on either side makes the comparison Nothing, treated as False, so the
            ' first assignment after construction runs no side effects. It also ends the re-entry
            ' below: clearing the period calls back here with False, which now equals the stored
            ' value.
            If PreviousValue <> value Then
                If Not value Then
                    ' Re-enters the DisqualificationPeriod setter, which assigns False to this
                    ' property again and marks the page dirty.
                    Me.DisqualificationPeriod = Nothing
                    Me.IsAllowCMP = False
                    Me.DisqualificationPeriodRequired = False
                Else
                    Me.DisqualificationPeriodRequired = True
                End If
            End If

            Me.RaisePropertyChanged("DisqualificationPeriod", "IsDisqualificationPeriodPopulated", "DisqualificationPeriodRequired")
        End Set
    End Property

    Public Property DisqualificationPeriodRequired As Boolean
        Get
            Return m_DisqualificationPeriodRequired
        End Get
        Set(value As Boolean)
            m_DisqualificationPeriodRequired = value
            Me.RaisePropertyChanged("DisqualificationPeriodRequired")
        End Set
    End Property
    Public Property SanctionPoints As Nullable(Of Integer)
        Get
            Return m_ViolationPenaltyModel.SanctionPoints
        End Get
        Set(value As Nullable(Of Integer))
            m_ViolationPenaltyModel.SanctionPoints = value
            m_UIParent.PageIsDirty = True

            m_IsSanctionPointsPopulated = If(value > 0, True, False)

            ' SanctionRequired is notified without being assigned here; its value is only brought
            ' in line when the IsSanctionPointsPopulated getter next runs.
            Me.RaisePropertyChanged("SanctionPoints", "IsSanctionPointsPopulated", "SanctionRequired")
        End Set
    End Property

    Public Property IsSanctionPointsPopulated As Nullable(Of Boolean)
        Get
            If m_IsSanctionPointsPopulated Is Nothing Then
                m_IsSanctionPointsPopulated = If(Me.SanctionPoints IsNot Nothing AndAlso Me.SanctionPoints > 0, True, False)
            End If

            ' Writes the backing field directly, so the sync raises no notification of its own.
            If Not m_IsSanctionPointsPopulated Then
                Me.m_SanctionRequired = False
            Else
                Me.m_SanctionRequired = True
            End If

            Return m_IsSanctionPointsPopulated
        End Get
        Set(value As Nullable(Of Boolean))
            m_IsSanctionPointsPopulated = value

            If Not value Then
                ' Re-enters the SanctionPoints setter, which stores Nothing, marks the page dirty
                ' and sets the backing flag to False.
                Me.SanctionPoints = Nothing
                Me.SanctionRequired = False
            Else
                Me.SanctionRequired = True
            End If

            Me.RaisePropertyChanged("SanctionPoints", "IsSanctionPointsPopulated", "SanctionRequired")
        End Set
    End Property

    Public Property SanctionRequired As Boolean
        Get
            Return m_SanctionRequired
        End Get
        Set(value As Boolean)
            m_SanctionRequired = value
            Me.RaisePropertyChanged("SanctionRequired")
        End Set
    End Property

    Public Property WarningLetter As Nullable(Of Boolean)
        Get
            Return m_ViolationPenaltyModel.WarningLetter
        End Get
        Set(value As Nullable(Of Boolean))
            ' The yes/no measures below have no populated or required pairing; each just writes
            ' the model, marks the page dirty and notifies.
            m_ViolationPenaltyModel.WarningLetter = value
            m_UIParent.PageIsDirty = True
            Me.RaisePropertyChanged("WarningLetter")
        End Set
    End Property

    Public Property MandatoryTraining As Nullable(Of Boolean)
        Get
            Return m_ViolationPenaltyModel.MandatoryTraining
        End Get
        Set(value As Nullable(Of Boolean))
            m_ViolationPenaltyModel.MandatoryTraining = value
            m_UIParent.PageIsDirty = True
            Me.RaisePropertyChanged("MandatoryTraining")
        End Set
    End Property

    Public Property PermanentDisqualification As Nullable(Of Boolean)
        Get
            Return m_ViolationPenaltyModel.PermanentDisqualification
        End Get
        Set(value As Nullable(Of Boolean))
            m_ViolationPenaltyModel.PermanentDisqualification = value
            m_UIParent.PageIsDirty = True
            Me.RaisePropertyChanged("PermanentDisqualification")
        End Set
    End Property

    Public Property IsAllowCMP As Boolean
        Get
            Return m_ViolationPenaltyModel.AllowCMP
        End Get
        Set(value As Boolean)
            ' Also cleared to False when the disqualification period is switched off.
            m_ViolationPenaltyModel.AllowCMP = value
            m_UIParent.PageIsDirty = True
            Me.RaisePropertyChanged("IsAllowCMP")
        End Set
    End Property

    ''' <summary>
    ''' Returns the wrapped instance with every edit made through this view model.
    ''' </summary>
    Public ReadOnly Property Model As Model.ViolationPenalty
        Get
            Return m_ViolationPenaltyModel
        End Get
    End Property

End Class
