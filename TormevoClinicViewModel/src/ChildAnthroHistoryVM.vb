Imports System.Collections.ObjectModel
Imports Tormevo.Clinic.ViewModel.Lookup
Imports Tormevo.Model
Imports Tormevo.Model.Lookup

''' <summary>
''' Holds a child and the rows shown in the anthropometric history grid. Both the constructor
''' and RefreshChildAnthroHistory start from an empty list.
''' </summary>
Public Class ChildAnthroHistoryVM
    Inherits ViewModelBase

    ' This is the summary class of any contact (of type anthropometric) that occur on or after the certification period.	
    ' It includes a formatted content of a given contact that goes into the history grid that will be displayed.	
    ' In the case of fullcycle visit, the UI will display one such item for each contact (certification)	

#Region "Members"
    Private m_Child As Child
    Private m_ChildAnthroContactsVM As List(Of ChildAnthroHistoryItemVM)
#End Region

#Region "Properties"
    Public ReadOnly Property Child As Child
        Get
            Return m_Child
        End Get
    End Property
    Public ReadOnly Property ChildAnthroContacts As List(Of ChildAnthroHistoryItemVM)
        Get
            Return m_ChildAnthroContactsVM
        End Get
    End Property

#End Region
    Public Overrides Property IsMeasurementStandard As Boolean
        Get
            Return MyBase.IsMeasurementStandard
        End Get
        Set(value As Boolean)
            ' The base value is set first so that each row copies the updated flag. Each row
            ' then raises its own notifications for its unit-dependent columns.
            MyBase.IsMeasurementStandard = value
            For Each vm As ChildAnthroHistoryItemVM In m_ChildAnthroContactsVM
                vm.ShowStandard = MyBase.IsMeasurementStandard
            Next
        End Set
    End Property

    Public Sub New(ByVal child As Child)
        m_Child = child
        Inititalize()
    End Sub
    Public Sub RefreshChildAnthroHistory()
        Inititalize()
        ' Inititalize replaces the list with a new instance. Bindings only pick up the new
        ' reference because of this notification.
        RaisePropertyChanged("ChildAnthroContacts")
    End Sub

    Private Sub Inititalize()
        m_ChildAnthroContactsVM = New List(Of ChildAnthroHistoryItemVM)
    End Sub
End Class

''' <summary>
''' One row of the history grid, formatting a single contact history item for display.
''' </summary>
Public Class ChildAnthroHistoryItemVM
    Inherits ViewModelBase
    Private m_HistoryItem As Model.ChildAnthropometricContactHistoryItem
    ''' <summary>
    ''' Rows show imperial units until the parent's IsMeasurementStandard setter pushes a value.
    ''' </summary>
    Private m_ShowStandard As Boolean = True
    Public Sub New(ByVal historyItem As Model.ChildAnthropometricContactHistoryItem)
        m_HistoryItem = historyItem
    End Sub
    Public ReadOnly Property HistoryItem As Model.ChildAnthropometricContactHistoryItem
        Get
            Return m_HistoryItem
        End Get
    End Property
#Region "Properties"
    Public ReadOnly Property ContactDate As String
        Get
            Return m_HistoryItem.Contact.ContactDate.ToShortDateString
        End Get
    End Property
    Public ReadOnly Property Age As String
        Get
            Return m_HistoryItem.Contact.Age.ToString
        End Get
    End Property
    Public Property ShowStandard As Boolean
        Get
            Return m_ShowStandard
        End Get
        Set(value As Boolean)
            m_ShowStandard = value
            ' Notify every member that the UI should refresh itself.
            RaisePropertyChanged("ShowStandard", "Height", "Weight", "HeadCircumference", "IncrementalWeightGain", "TotalWeightGain")
        End Set
    End Property
    Public ReadOnly Property Height As String
        Get
            If ShowStandard Then
                ' The parts come straight from the measurement, so 3 feet and 2 inches shows
                ' as "3 ft, 2 in".
                Return String.Format("{0} ft, {1} in", m_HistoryItem.Contact.Height.Feet, m_HistoryItem.Contact.Height.Inches)
            Else
                Return String.Format("{0} m, {1} cms", m_HistoryItem.Contact.Height.Meters, m_HistoryItem.Contact.Height.Centimeters)
            End If
        End Get
    End Property
    Public ReadOnly Property Weight As String
        Get
            If ShowStandard Then
                Return String.Format("{0} lb, {1} oz", m_HistoryItem.Contact.Weight.Pounds, m_HistoryItem.Contact.Weight.Ounces)
            Else
                Return String.Format("{0} k, {1} gm", m_HistoryItem.Contact.Weight.Kilograms, m_HistoryItem.Contact.Weight.Grams)
            End If
        End Get
    End Property
    Public ReadOnly Property BMI As Decimal
        Get
            ' BMI and the BMI percentile use this row's IsMeasurementStandard, not
            ' ShowStandard. They are not in the list raised when ShowStandard changes.
            Return Me.m_HistoryItem.Contact.BMI(IsMeasurementStandard)
        End Get
    End Property
    Public ReadOnly Property IsLengthRecumbent As String
        Get
            ' "R" when the length was taken recumbent, "S" otherwise.
            Return If(Me.m_HistoryItem.Contact.IsLengthRecumbent, "R", "S")
        End Get
    End Property
    Public ReadOnly Property HeadCircumference As String
        Get
            If ShowStandard Then
                Return String.Format("{0} ft, {1} in", m_HistoryItem.Contact.HeadCircumference.Feet, m_HistoryItem.Contact.HeadCircumference.Inches)
            Else
                Return String.Format("{0} m, {1} cms", m_HistoryItem.Contact.HeadCircumference.Meters, m_HistoryItem.Contact.HeadCircumference.Centimeters)
            End If
        End Get
    End Property
    Public ReadOnly Property HCToAgePercentile As Decimal
        Get
            Return Me.m_HistoryItem.Contact.HCToAgePercentile
        End Get
    End Property
    Public ReadOnly Property BMIToAgePercentile As Decimal
        Get
            Return Me.m_HistoryItem.Contact.BMIToAgePercentile(IsMeasurementStandard)
        End Get
    End Property
    Public ReadOnly Property LengthToAgePercentile As Decimal
        Get

            ' Above 24 months the stature percentile is shown. At 24 months or younger the
            ' length percentile is used, so exactly 24 months still counts as length.
            If Me.m_HistoryItem.Contact.Age.AgeInMonths > 24 Then
                Return Me.m_HistoryItem.Contact.StatureToAgePercentile
            Else
                Return Me.m_HistoryItem.Contact.LengthToAgePercentile
            End If

        End Get
    End Property
    Public ReadOnly Property WeightToAgePercentile As Decimal
        Get
            Return Me.m_HistoryItem.Contact.WeightToAgePercentile
        End Get
    End Property
    Public ReadOnly Property WeightToLengthPercentile As Decimal
        Get

            ' Same age boundary as LengthToAgePercentile: weight-to-stature above 24 months,
            ' weight-to-length at 24 or younger.
            If Me.m_HistoryItem.Contact.Age.AgeInMonths > 24 Then
                Return Me.m_HistoryItem.Contact.WeightToStaturePercentile
            Else
                Return Me.m_HistoryItem.Contact.WeightToLengthPercentile
            End If

        End Get
    End Property
    Public ReadOnly Property IncrementalWeightGain As String
        Get
            If ShowStandard Then
                ' Incremental gain comes from IncrementalWeightGain, while the total column
                ' below reads ActualWeightGain.
                Return String.Format("{0} lb, {1} oz", m_HistoryItem.IncrementalWeightGain.Pounds, m_HistoryItem.IncrementalWeightGain.Ounces)
            Else
                Return String.Format("{0} k, {1} gm", m_HistoryItem.IncrementalWeightGain.Kilograms, m_HistoryItem.IncrementalWeightGain.Grams)
            End If
        End Get
    End Property
    Public ReadOnly Property TotalWeightGain As String
        Get
            If ShowStandard Then
                Return String.Format("{0} lb, {1} oz", m_HistoryItem.ActualWeightGain.Pounds, m_HistoryItem.ActualWeightGain.Ounces)
            Else
                Return String.Format("{0} k, {1} gm", m_HistoryItem.ActualWeightGain.Kilograms, m_HistoryItem.ActualWeightGain.Grams)
            End If
        End Get
    End Property
    Public ReadOnly Property ReferralSource As String
        Get
            ' The name is only read when a referral source ID is set. Otherwise Nothing is
            ' returned and the grid cell stays empty.
            If m_HistoryItem.Contact.LengthWeightReferralSourceID.HasValue Then
                Return m_HistoryItem.Contact.ReferralSource.Name
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property WHOLengthToAgePercentile As Decimal
        Get
            ' WHO percentiles cover ages up to and including 24 months, the same boundary used
            ' for the length and stature choice above.
            If Me.m_HistoryItem.Contact.Age.AgeInMonths <= 24 Then
                Return Me.m_HistoryItem.Contact.WHOLengthToAgePercentile
            Else
                'WHO no available >24 months
            End If
        End Get
    End Property
    Public ReadOnly Property WHOWeightToAgePercentile As Decimal
        Get
            If Me.m_HistoryItem.Contact.Age.AgeInMonths <= 24 Then
                Return Me.m_HistoryItem.Contact.WHOWeightToAgePercentile
            Else
                'WHO no available >24 months
            End If
        End Get
    End Property
    Public ReadOnly Property WHOWeightToLengthPercentile As Decimal
        Get
            If Me.m_HistoryItem.Contact.Age.AgeInMonths <= 24 Then
                Return Me.m_HistoryItem.Contact.WHOWeightToLengthPercentile
            Else
                'WHO no available >24 months
            End If
        End Get
    End Property

    Public ReadOnly Property WHOHCToAgePercentile As Decimal
        Get
            If Me.m_HistoryItem.Contact.Age.AgeInMonths <= 24 Then
                Return Me.m_HistoryItem.Contact.WHOHCToAgePercentile
            Else
                'WHO no available >24 months
            End If
        End Get
    End Property

#End Region


End Class

''' <summary>
''' A child's height and weight history row as the detailed care plan prints it: the history row
''' with its measurement date and the expected weight gain beside the actual one.
''' </summary>
Public Class ChildAnthropometricContactHistoryItemVM
    Inherits ChildAnthroHistoryItemVM

    Public Sub New(ByVal historyItem As Model.ChildAnthropometricContactHistoryItem)
        MyBase.New(historyItem)
    End Sub

    Public ReadOnly Property MeasurementDate As Date
        Get
            Return HistoryItem.Contact.MeasurementDate
        End Get
    End Property

    ''' <summary>The weight gain expected since the previous contact; empty when none is known.</summary>
    Public ReadOnly Property ExpectedWeightGain As String
        Get
            Return FormatWeight(HistoryItem.ExpectedWeightGain)
        End Get
    End Property

    ''' <summary>The actual weight gain less the expected one; empty when either is not known.</summary>
    Public ReadOnly Property DifferencweBetweenWeightGainAndExpected As String
        Get
            Dim actual As Model.Weight = HistoryItem.ActualWeightGain
            Dim expected As Model.Weight = HistoryItem.ExpectedWeightGain
            If actual Is Nothing OrElse expected Is Nothing Then Return String.Empty
            Dim grams As Decimal = actual.TotalWeightInGrams - expected.TotalWeightInGrams
            Dim text As String = FormatWeight(New Model.Weight(Model.MeasurementType.Metric, 0D, Math.Abs(grams)))
            Return If(grams < 0, "-" & text, text)
        End Get
    End Property

    Private Function FormatWeight(ByVal Value As Model.Weight) As String
        If Value Is Nothing Then Return String.Empty
        If ShowStandard Then
            Return String.Format("{0} lb, {1} oz", Value.Pounds, Value.Ounces)
        End If
        Return String.Format("{0} k, {1} gm", Value.Kilograms, Value.Grams)
    End Function

End Class

'NOTE: ChildAnthroHistoryVM is intended to move any anthropoemtric contact recorded on a given day into a collection that RecordWeight form can reference.
'Since Recordweight VM is passed a copy of the last Anthropometric contact in teh Child object, it can now check History collection to see if a contact is already
'recorded today, or is being carried over in "New" mode. 
