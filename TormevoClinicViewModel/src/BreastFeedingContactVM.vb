' Builds the breastfeeding section for one individual by pairing an editable contact view model
' with a history view model, then pre-fills the editable one from the most recent historical
' contact. The constructors choose whose history to load, either the individual or a linked child,
' and which child flag applies; Initialize covers the paths that pass False for that flag. The
' constructors end by enabling error listening and clearing PageIsDirty. PageIsDirty combines this
' object's flag with the editable control's flag, and clearing it clears both.
Imports Tormevo.Model
''' <summary>
''' This is the parent view model for BreastFeedingContact and the 
''' </summary>
Public Class BreastFeedingContactVM
    Inherits ViewModelBase


#Region "Fields"
    Private m_BreastFeedingContactControlVM As BreastFeedingContactControlVM
    Private m_BreastFeedingContactHistoryVM As BreastFeedingContactHistoryVM
    Private m_Individual As Individual
    ''' <summary>
    ''' Taken from the linked child when one is given; otherwise it stays 0.
    ''' </summary>
    Private m_LinkedChildID As Integer
    Private m_IsForChild As Boolean
    Private m_IsRequired As Boolean
    Private m_FullName As String
#End Region

#Region "Properties"
    Public ReadOnly Property BreastFeedingContactControlVM() As BreastFeedingContactControlVM
        Get
            Return m_BreastFeedingContactControlVM
        End Get
    End Property
    Public ReadOnly Property BreastFeedingContactHistoryVM() As BreastFeedingContactHistoryVM
        Get
            Return m_BreastFeedingContactHistoryVM
        End Get
    End Property

    Public Property IsRequired() As Boolean
        Get
            Return m_IsRequired
        End Get
        Set(ByVal value As Boolean)
            m_IsRequired = value
            RaisePropertyChanged("IsRequired")
        End Set
    End Property
    Public Property FullName() As String
        Get
            Return m_FullName
        End Get
        Set(ByVal value As String)
            m_FullName = value
        End Set
    End Property
    Public Overrides Property PageIsDirty As Boolean
        Get
            ' Reports dirty if either this object or the editable control has changes, so edits
            ' inside the control mark the whole section.
            Return MyBase.PageIsDirty OrElse (m_BreastFeedingContactControlVM IsNot Nothing AndAlso m_BreastFeedingContactControlVM.PageIsDirty)

        End Get
        Set(value As Boolean)
            ' Only a reset to False is pushed down to the control; setting True marks only this
            ' object.
            If Not value AndAlso m_BreastFeedingContactControlVM IsNot Nothing Then
                m_BreastFeedingContactControlVM.PageIsDirty = False
            End If

            MyBase.PageIsDirty = value


        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal Individual As Individual, ByVal LinkedChild As Child)
        ' Initialize works only from its parameters, so it can run before m_Individual is
        ' assigned; m_IsForChild is then fixed to False, matching the False flag Initialize passes
        ' to both view models.
        Me.Initialize(Individual, LinkedChild)
        m_Individual = Individual
        If LinkedChild IsNot Nothing Then
            m_LinkedChildID = LinkedChild.ID
        End If


        m_IsForChild = False
        Me.ListenforErrorChanges = True
        ' Cleared last so that values set while building and pre-filling the control do not leave
        ' the section dirty.
        PageIsDirty = False
    End Sub
    Public Sub New(ByVal Individual As Individual, ByVal NoInfant As Boolean, ByVal LinkedChild As Child, ByVal IsForChild As Boolean, MotherPregnancy As Pregnancy)
        ' NoInfant selects only the label: "Infant" when True and "Mother" when False; the
        ' individual's own name is not used on this path.
        If NoInfant Then
            FullName = "Infant"
        Else
            FullName = "Mother"
        End If
        m_BreastFeedingContactControlVM = New BreastFeedingContactControlVM(Individual, LinkedChild, IsForChild, MotherPregnancy)
        m_BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(Individual, IsForChild)
        m_Individual = Individual
        If LinkedChild IsNot Nothing Then
            m_LinkedChildID = LinkedChild.ID
        End If

        m_IsForChild = IsForChild
        ' Must follow both assignments above, because it reads the history list and writes into
        ' the control.
        Me.MapBFContactFromHistory
        Me.ListenforErrorChanges = True
        PageIsDirty = False
    End Sub

    Sub MapBFContactFromHistory()
        If m_BreastFeedingContactHistoryVM IsNot Nothing And m_BreastFeedingContactHistoryVM.BreastFeedingContacts.Count > 0 Then
            ' The contact with the latest DataCollectionDate wins, so of two contacts the later
            ' one pre-fills the form; the Count check above means the list is not empty here.
            Dim MostRecentBFContact As BreastFeedingContact = m_BreastFeedingContactHistoryVM.BreastFeedingContacts.OrderByDescending(Function(x) x.DataCollectionDate).FirstOrDefault
            m_BreastFeedingContactControlVM.IsBreastFeeding = MostRecentBFContact.IsBreastfeeding
            m_BreastFeedingContactControlVM.EverBreastfed = MostRecentBFContact.EverBreastfed
            If MostRecentBFContact.Frequency IsNot Nothing Then
                ' EF6 version
                '   uses an object from an earlier context. Therefore, need to use ID to query the instance in the current context.
                Dim FrequencyID As Integer = MostRecentBFContact.Frequency.ID
                ' Matching by ID against the configuration list makes the control hold the same
                ' instance that its choice list contains; if no ID matches, the field becomes
                ' Nothing.
                m_BreastFeedingContactControlVM.Frequency = ConfigurationVM.BreastFeedingFrequencies.
                    Where(Function(x) x.ID = FrequencyID).FirstOrDefault

            End If
            If MostRecentBFContact.BreastFeedingStoppedAge IsNot Nothing Then
                ' EF6 version
                Dim StoppedAgeID As Integer? = MostRecentBFContact.BreastFeedingStoppedAgeID
                m_BreastFeedingContactControlVM.BreastFeedingStoppedAge = ConfigurationVM.BreastFeedingStoppedAges.
                   Where(Function(x) x.ID = StoppedAgeID.Value).FirstOrDefault
            End If
            If MostRecentBFContact.StoppedReason IsNot Nothing Then
                ' EF6 version
                Dim StoppedReasonID As Integer? = MostRecentBFContact.BreastFeedingStoppedReasonID
                m_BreastFeedingContactControlVM.StoppedReason = ConfigurationVM.BreastFeedingStoppedReasons.
                   Where(Function(x) x.ID = StoppedReasonID.Value).FirstOrDefault
            End If
            ' Counts and formula values are plain values and are copied as they are, without any
            ' lookup.
            m_BreastFeedingContactControlVM.NumberofWetDiapers = MostRecentBFContact.NumberofWetDiapers
            m_BreastFeedingContactControlVM.NumberofStools = MostRecentBFContact.NumberofStools
            m_BreastFeedingContactControlVM.IsGivingFormula = MostRecentBFContact.IsGivingFormula
            m_BreastFeedingContactControlVM.FormulaAmountInOunces = MostRecentBFContact.FormulaAmountInOunces
        End If
    End Sub

    Public Sub New(ByVal Individual As Individual, ByVal LinkedChild As Child, ByVal IsForChild As Boolean)
        If IsForChild Then
            ' A child individual gets a section only when it is a foster child or cannot be
            ' auto-linked; otherwise both view models stay Nothing while the rest of the
            ' constructor still runs.
            If Individual.IsChild Then
                ' if the Child is AutoDYADLinked, then the data are identical, i.e. no need to display the section.
                If Individual.IsFosterChild OrElse _
                    Not DirectCast(Individual, Child).CanBeAutoDYADLinked Then
                    FullName = Individual.FullName
                    ' IsForChild = True, so fkLinkedChildId is not relevant!
                    m_BreastFeedingContactControlVM = New BreastFeedingContactControlVM(Individual, LinkedChild, IsForChild, Nothing)
                    m_BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(Individual, IsForChild)
                    Me.MapBFContactFromHistory
                End If
            ElseIf LinkedChild IsNot Nothing Then
                FullName = Individual.FullName
                m_BreastFeedingContactControlVM = New BreastFeedingContactControlVM(Individual, LinkedChild, IsForChild, Nothing)
                m_BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(LinkedChild, IsForChild)
                Me.MapBFContactFromHistory
            Else
                ' There is no child to show, so the code falls back to the setup that passes False
                ' as the child flag.
                Initialize(Individual, LinkedChild)
            End If
        Else
            Initialize(Individual, LinkedChild)
        End If
        
        m_Individual = Individual
        If LinkedChild IsNot Nothing Then
            m_LinkedChildID = LinkedChild.ID
        End If

        m_IsForChild = IsForChild
        Me.ListenforErrorChanges = True
        PageIsDirty = False
    End Sub
#End Region

#Region "Methods"
    Private Sub Initialize(ByVal Individual As Individual, ByVal LinkedChild As Child)
        ' With a linked child, the label and history come from the child while the editor still
        ' receives the individual; both view models get False as the child flag.
        If LinkedChild IsNot Nothing Then
            FullName = LinkedChild.FullName
            m_BreastFeedingContactControlVM = New BreastFeedingContactControlVM(Individual, LinkedChild, False, Nothing)
            m_BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(LinkedChild, False)
        Else
            FullName = Individual.FullName
            m_BreastFeedingContactControlVM = New BreastFeedingContactControlVM(Individual, LinkedChild, False, Nothing)
            m_BreastFeedingContactHistoryVM = New BreastFeedingContactHistoryVM(Individual, False)
        End If

        ' Every path through Initialize runs this step, so those sections are pre-filled from
        ' history too.
        Me.MapBFContactFromHistory


    End Sub
#End Region

End Class
