''' <summary>
''' The breastfeeding questions of a breastfeeding contact for a woman or a child.
''' </summary>
Public Class BreastFeedingContactControlVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Holds the answers of one breastfeeding contact for binding. Each answer has a backing field,
    ''' and its setter goes through Answered, which drops a value equal to the stored one and
    ''' otherwise stores it, sets PageIsDirty and raises PropertyChanged, in that order. The
    ''' constructor fixes who the contact is about, and those four values cannot change afterwards.
    ''' </summary>
    Private m_IsBreastFeeding As Boolean
    Private m_EverBreastfed As String
    Private m_Frequency As Lookup.BreastFeedingFrequency
    Private m_BreastFeedingStoppedAge As Lookup.BreastFeedingStoppedAge
    Private m_StoppedReason As Lookup.BreastFeedingStoppedReason
    Private m_NumberofWetDiapers As String
    Private m_NumberofStools As String
    Private m_IsGivingFormula As Boolean
    Private m_FormulaAmountInOunces As String

    ''' <summary>The woman (or the child, IsForChild) the contact is about, her linked child and, for a mother, her pregnancy.</summary>
    Public ReadOnly Property Individual As Model.Individual
    Public ReadOnly Property LinkedChild As Model.Child
    Public ReadOnly Property IsForChild As Boolean
    Public ReadOnly Property MotherPregnancy As Model.Pregnancy

    ''' <summary>
    ''' The arguments are stored as given, with no checks, so any of them may be Nothing.
    ''' </summary>
    Public Sub New(Individual As Model.Individual, LinkedChild As Model.Child, IsForChild As Boolean, MotherPregnancy As Model.Pregnancy)
        Me.Individual = Individual
        Me.LinkedChild = LinkedChild
        Me.IsForChild = IsForChild
        Me.MotherPregnancy = MotherPregnancy
    End Sub

    ' Each answer marks the contact changed when it changes.
    Private Sub Answered(Of T)(ByRef Field As T, Value As T, PropertyName As String)
        ' Object.Equals also covers Nothing. Setting Nothing over Nothing, or False over the
        ' default False, returns here without marking the page dirty or raising a notification.
        If Object.Equals(Field, Value) Then Return
        Field = Value
        ' The flag is set before the notification, so a PropertyChanged handler already sees the
        ' page as dirty.
        PageIsDirty = True
        RaisePropertyChanged(PropertyName)
    End Sub

    Public Property IsBreastFeeding As Boolean
        Get
            Return m_IsBreastFeeding
        End Get
        Set(value As Boolean)
            Answered(m_IsBreastFeeding, value, NameOf(IsBreastFeeding))
        End Set
    End Property

    ''' <summary>
    ''' Strings compare by value and case, so changing "Yes" to "yes" counts as a new answer and
    ''' dirties the page.
    ''' </summary>
    Public Property EverBreastfed As String
        Get
            Return m_EverBreastfed
        End Get
        Set(value As String)
            Answered(m_EverBreastfed, value, NameOf(EverBreastfed))
        End Set
    End Property

    ''' <summary>
    ''' Lookup values compare through their own Equals, so reselecting an equal entry changes
    ''' nothing.
    ''' </summary>
    Public Property Frequency As Lookup.BreastFeedingFrequency
        Get
            Return m_Frequency
        End Get
        Set(value As Lookup.BreastFeedingFrequency)
            Answered(m_Frequency, value, NameOf(Frequency))
        End Set
    End Property

    Public Property BreastFeedingStoppedAge As Lookup.BreastFeedingStoppedAge
        Get
            Return m_BreastFeedingStoppedAge
        End Get
        Set(value As Lookup.BreastFeedingStoppedAge)
            Answered(m_BreastFeedingStoppedAge, value, NameOf(BreastFeedingStoppedAge))
        End Set
    End Property

    Public Property StoppedReason As Lookup.BreastFeedingStoppedReason
        Get
            Return m_StoppedReason
        End Get
        Set(value As Lookup.BreastFeedingStoppedReason)
            Answered(m_StoppedReason, value, NameOf(StoppedReason))
        End Set
    End Property

    ''' <summary>
    ''' Counts are kept as text, with no parsing or range check, so any entry is stored as typed.
    ''' </summary>
    Public Property NumberofWetDiapers As String
        Get
            Return m_NumberofWetDiapers
        End Get
        Set(value As String)
            Answered(m_NumberofWetDiapers, value, NameOf(NumberofWetDiapers))
        End Set
    End Property

    Public Property NumberofStools As String
        Get
            Return m_NumberofStools
        End Get
        Set(value As String)
            Answered(m_NumberofStools, value, NameOf(NumberofStools))
        End Set
    End Property

    Public Property IsGivingFormula As Boolean
        Get
            Return m_IsGivingFormula
        End Get
        Set(value As Boolean)
            Answered(m_IsGivingFormula, value, NameOf(IsGivingFormula))
        End Set
    End Property

    ''' <summary>
    ''' The amount is stored as typed and never converted to a number. Changing Nothing to an empty
    ''' string counts as a change.
    ''' </summary>
    Public Property FormulaAmountInOunces As String
        Get
            Return m_FormulaAmountInOunces
        End Get
        Set(value As String)
            Answered(m_FormulaAmountInOunces, value, NameOf(FormulaAmountInOunces))
        End Set
    End Property
End Class
