' Gathers what one growth chart needs into a single object: titles, note, colours, axis ranges and
' units, the participant's plotted points, a set of reference curves, and the rows for the child
' or woman grids. Each reference curve is a list of GrowthStatistic points paired with a
' Visibility flag of the same name, so a curve can be hidden without emptying its list.
' Participant points are SelectedContact values with tooltip text. None of the three classes
' raises change notifications and every list starts empty, so a view bound to the object sees only
' what was set before binding.
Imports System.Windows

Public Class SelectedContacts
    ''' <summary>
    ''' Title and note are plain text with no length or format rule.
    ''' </summary>
    Private m_ChartTitle As String
    Private m_ChartNote As String
    ''' <summary>
    ''' Colours are plain strings; nothing here converts or checks them, so an unrecognised colour
    ''' name is stored as given.
    ''' </summary>
    Private m_StatisticalCurveColor As String
    Private m_ParticipantCurveColor As String

    Private m_XTitle As String
    ''' <summary>
    ''' Nothing checks that XMin is below XMax or that XInterval is positive. If XInterval is used
    ''' as the tick step, 0 to 24 at 3 gives (24 − 0) / 3 = 8 steps and 9 labels.
    ''' </summary>
    Private m_XMin As Double
    Private m_XMax As Double
    Private m_XInterval As Double
    ''' <summary>
    ''' Measurement text for the axis, kept apart from XTitle so the two can differ.
    ''' </summary>
    Private m_XMeasurement As String

    Private m_YTitle As String
    Private m_YMeasurement As String
    ''' <summary>
    ''' Same rules as the X range: there is no ordering or positive-interval check, and all three
    ''' default to 0 until set.
    ''' </summary>
    Private m_YMin As Double
    Private m_YMax As Double
    Private m_YInterval As Double

    ''' <summary>
    ''' An unset Visibility field holds Visible, the enum's zero value, so every curve is shown
    ''' unless its flag is set to Hidden or Collapsed; GrowthStatistic.ShowLabel instead starts
    ''' Collapsed explicitly.
    ''' </summary>
    Private m_GrowthStatisticsMeanVisibility As Visibility
    Private m_GrowthStatistics2PercentVisibility As Visibility
    Private m_GrowthStatistics5PercentVisibility As Visibility
    Private m_GrowthStatistics10PercentVisibility As Visibility
    Private m_GrowthStatistics25PercentVisibility As Visibility
    Private m_GrowthStatistics75PercentVisibility As Visibility
    Private m_GrowthStatistics90PercentVisibility As Visibility
    Private m_GrowthStatistics95PercentVisibility As Visibility
    Private m_GrowthStatistics98PercentVisibility As Visibility

    ''' <summary>
    ''' Two series of the same point type; both start as empty lists, so a caller can Add without a
    ''' Nothing check.
    ''' </summary>
    Private m_Contacts As New List(Of SelectedContact)
    Private m_OtherContacts As New List(Of SelectedContact)
    ''' <summary>
    ''' The mean plus eight percentile curves at 2, 5, 10, 25, 75, 90, 95 and 98, each in its own
    ''' list so one can be replaced or left empty without touching the others.
    ''' </summary>
    Private m_GrowthStatisticsMean As New List(Of GrowthStatistic)
    Private m_GrowthStatistics2Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics5Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics10Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics25Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics75Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics90Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics95Percent As New List(Of GrowthStatistic)
    Private m_GrowthStatistics98Percent As New List(Of GrowthStatistic)

    ''' <summary>
    ''' Both grids exist on every instance; nothing here ensures that only one of them is filled.
    ''' </summary>
    Private m_ChildGridItems As New List(Of ChildGridItem)
    Private m_WomanGridItems As New List(Of WomanGridItem)

    ''' <summary>
    ''' Mirrors the EDD members of EDDList, but this SelectedEDD raises no change notification.
    ''' </summary>
    Private m_EDDListItems As New List(Of EDDListItem)
    Private m_SelectedEDD As String

    Public Property ChartTitle As String
        Get
            Return m_ChartTitle
        End Get
        Set(value As String)
            m_ChartTitle = value
        End Set
    End Property

    Public Property ChartNote As String
        Get
            Return m_ChartNote
        End Get
        Set(value As String)
            m_ChartNote = value
        End Set
    End Property

    Public Property StatisticalCurveColor As String
        Get
            Return m_StatisticalCurveColor
        End Get
        Set(value As String)
            m_StatisticalCurveColor = value
        End Set
    End Property

    Public Property ParticipantCurveColor As String
        Get
            Return m_ParticipantCurveColor
        End Get
        Set(value As String)
            m_ParticipantCurveColor = value
        End Set
    End Property

    Public Property XMeasurement As String
        Get
            Return m_XMeasurement
        End Get
        Set(value As String)
            m_XMeasurement = value
        End Set
    End Property

    Public Property YMeasurement As String
        Get
            Return m_YMeasurement
        End Get
        Set(value As String)
            m_YMeasurement = value
        End Set
    End Property

    Public Property XTitle As String
        Get
            Return m_XTitle
        End Get
        Set(value As String)
            m_XTitle = value
        End Set
    End Property

    Public Property XMin As Double
        Get
            Return m_XMin
        End Get
        Set(value As Double)
            m_XMin = value
        End Set
    End Property

    Public Property XMax As Double
        Get
            Return m_XMax
        End Get
        Set(value As Double)
            m_XMax = value
        End Set
    End Property

    ''' <summary>
    ''' Zero or a negative value is accepted here without complaint.
    ''' </summary>
    Public Property XInterval As Double
        Get
            Return m_XInterval
        End Get
        Set(value As Double)
            m_XInterval = value
        End Set
    End Property

    Public Property YTitle As String
        Get
            Return m_YTitle
        End Get
        Set(value As String)
            m_YTitle = value
        End Set
    End Property

    Public Property YMin As Double
        Get
            Return m_YMin
        End Get
        Set(value As Double)
            m_YMin = value
        End Set
    End Property

    Public Property YMax As Double
        Get
            Return m_YMax
        End Get
        Set(value As Double)
            m_YMax = value
        End Set
    End Property

    Public Property YInterval As Double
        Get
            Return m_YInterval
        End Get
        Set(value As Double)
            m_YInterval = value
        End Set
    End Property

    ''' <summary>
    ''' The list and this flag are independent, so hiding a curve keeps its points, and an empty
    ''' list marked Visible shows nothing.
    ''' </summary>
    Public Property GrowthStatisticsMeanVisibility As Visibility
        Get
            Return m_GrowthStatisticsMeanVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatisticsMeanVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics2PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics2PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics2PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics5PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics5PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics5PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics10PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics10PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics10PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics25PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics25PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics25PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics75PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics75PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics75PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics90PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics90PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics90PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics95PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics95PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics95PercentVisibility = value
        End Set
    End Property

    Public Property GrowthStatistics98PercentVisibility As Visibility
        Get
            Return m_GrowthStatistics98PercentVisibility
        End Get
        Set(value As Visibility)
            m_GrowthStatistics98PercentVisibility = value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the list reference: items later added to the old list no longer reach
    ''' this object, and assigning Nothing makes the getter return Nothing.
    ''' </summary>
    Public Property Contacts As List(Of SelectedContact)
        Get
            Return m_Contacts
        End Get
        Set(value As List(Of SelectedContact))
            m_Contacts = value
        End Set
    End Property

    Public Property OtherContacts As List(Of SelectedContact)
        Get
            Return m_OtherContacts
        End Get
        Set(value As List(Of SelectedContact))
            m_OtherContacts = value
        End Set
    End Property

    ''' <summary>
    ''' Same replace-by-reference rule as Contacts; points stay in whatever order the caller adds
    ''' them, with no sorting by IndependantValue.
    ''' </summary>
    Public Property GrowthStatisticsMean As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatisticsMean
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatisticsMean = value
        End Set
    End Property

    Public Property GrowthStatistics2Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics2Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics2Percent = value
        End Set
    End Property

    Public Property GrowthStatistics5Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics5Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics5Percent = value
        End Set
    End Property

    Public Property GrowthStatistics10Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics10Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics10Percent = value
        End Set
    End Property

    Public Property GrowthStatistics25Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics25Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics25Percent = value
        End Set
    End Property

    Public Property GrowthStatistics75Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics75Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics75Percent = value
        End Set
    End Property

    Public Property GrowthStatistics90Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics90Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics90Percent = value
        End Set
    End Property

    Public Property GrowthStatistics95Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics95Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics95Percent = value
        End Set
    End Property

    Public Property GrowthStatistics98Percent As List(Of GrowthStatistic)
        Get
            Return m_GrowthStatistics98Percent
        End Get
        Set(value As List(Of GrowthStatistic))
            m_GrowthStatistics98Percent = value
        End Set
    End Property

    ''' <summary>
    ''' Rows for the child grid; assigning a new list replaces the initial empty one.
    ''' </summary>
    Public Property ChildGridItems As List(Of ChildGridItem)
        Get
            Return m_ChildGridItems
        End Get
        Set(value As List(Of ChildGridItem))
            m_ChildGridItems = value
        End Set
    End Property
    Public Property WomanGridItems As List(Of WomanGridItem)
        Get
            Return m_WomanGridItems
        End Get
        Set(value As List(Of WomanGridItem))
            m_WomanGridItems = value
        End Set
    End Property
    ''' <summary>
    ''' Starts empty; assigning replaces the reference, as with the other lists.
    ''' </summary>
    Public Property EDDListItems As List(Of EDDListItem)
        Get
            Return m_EDDListItems
        End Get
        Set(value As List(Of EDDListItem))
            m_EDDListItems = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike EDDList.SelectedEDD, setting this raises no notification, so a selection changed
    ''' after binding is not shown.
    ''' </summary>
    Public Property SelectedEDD As String
        Get
            Return m_SelectedEDD
        End Get
        Set(value As String)
            m_SelectedEDD = value
        End Set
    End Property
End Class

''' <summary>
''' One participant point: two numeric values and the tooltip text shown for it.
''' </summary>
Public Class SelectedContact
    Private m_DependantValue As Double
    Private m_IndependantValue As Double
    Private m_ToolTip As String

    ''' <summary>
    ''' Double defaults to 0, so an unset value reads as 0, not as missing.
    ''' </summary>
    Public Property DependantValue As Double
        Get
            Return m_DependantValue
        End Get
        Set(value As Double)
            m_DependantValue = value
        End Set
    End Property

    ''' <summary>
    ''' The two values of a point are set separately, so one can be set without the other, leaving
    ''' the unset one at 0.
    ''' </summary>
    Public Property IndependantValue As Double
        Get
            Return m_IndependantValue
        End Get
        Set(value As Double)
            m_IndependantValue = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; Nothing or an empty string is accepted.
    ''' </summary>
    Public Property ToolTip As String
        Get
            Return m_ToolTip
        End Get
        Set(value As String)
            m_ToolTip = value
        End Set
    End Property
End Class


'Class to contain points when defining Statistics Growth Curves
Public Class GrowthStatistic

    ''' <summary>
    ''' Same two-value shape as SelectedContact but without a tooltip, plus a per-point label flag;
    ''' unset values read as 0.
    ''' </summary>
    Private m_DependantValue As Double
    Private m_IndependantValue As Double
    ''' <summary>
    ''' Starts Collapsed, so no point's label shows unless a caller sets this to Visible for that
    ''' point.
    ''' </summary>
    Private m_ShowLabel As Visibility = Windows.Visibility.Collapsed

    Public Property DependantValue As Double
        Get
            Return m_DependantValue
        End Get
        Set(value As Double)
            m_DependantValue = value
        End Set
    End Property

    Public Property IndependantValue As Double
        Get
            Return m_IndependantValue
        End Get
        Set(value As Double)
            m_IndependantValue = value
        End Set
    End Property

    ''' <summary>
    ''' Held per point, so labels can be turned on for some points of a curve and not others.
    ''' </summary>
    Public Property ShowLabel As Visibility
        Get
            Return m_ShowLabel
        End Get
        Set(value As Visibility)
            m_ShowLabel = value
        End Set
    End Property
End Class
