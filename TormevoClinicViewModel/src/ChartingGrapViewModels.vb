' Plain data holders that describe a line chart for binding. The abstract ChartingGraph carries
' titles, notes, axis ranges and legend visibility, and ChartingLineGraph adds seven numbered
' series and several item lists. ChartingLineDataPoint is one point of a series. None of these
' types raises change notifications, so a graph object should be fully filled before a view binds
' to it. Each series is four properties sharing one number (title, color, visibility, data
' points), and every setter stores its value as given.
Imports System
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Controls
Imports Tormevo.Framework
Imports Tormevo.Framework.Logging
Imports Tormevo.Framework.ExceptionHandling
Imports Tormevo.Model
Imports Microsoft.Practices.Composite.Events
Imports System.Windows.Media.Brushes
Imports System.ServiceModel
''' <summary>
''' Declared MustInherit yet has no abstract members; it only holds the settings shared by chart
''' kinds.
''' </summary>
Public MustInherit Class ChartingGraph

    ''' <summary>
    ''' ChartTitle and ChartNote are free text passed through unchanged, and both start as Nothing.
    ''' </summary>
    Public Property ChartTitle() As String
        Get
            Return m_ChartTitle
        End Get
        Set(value As String)
            m_ChartTitle = value
        End Set
    End Property
    Private m_ChartTitle As String

    Public Property ChartNote() As String
        Get
            Return m_ChartNote
        End Get
        Set(value As String)
            m_ChartNote = value
        End Set
    End Property
    Private m_ChartNote As String

    ''' <summary>
    ''' XMeasurement and YMeasurement are kept apart from XTitle and YTitle; nothing here combines
    ''' them, so a view binds each one it shows.
    ''' </summary>
    Public Property XMeasurement() As String
        Get
            Return m_XMeasurement
        End Get
        Set(value As String)
            m_XMeasurement = value
        End Set
    End Property
    Private m_XMeasurement As String

    Public Property YMeasurement() As String
        Get
            Return m_YMeasurement
        End Get
        Set(value As String)
            m_YMeasurement = value
        End Set
    End Property
    Private m_YMeasurement As String

    Public Property XTitle() As String
        Get
            Return m_XTitle
        End Get
        Set(value As String)
            m_XTitle = value
        End Set
    End Property
    Private m_XTitle As String

    ''' <summary>
    ''' XMin, XMax and XInterval start at 0 and are not checked against each other, so a caller sets
    ''' a usable range before display. For example, 0, 40 and 4 give (40 - 0) / 4 = 10 steps.
    ''' </summary>
    Public Property XMin() As Double
        Get
            Return m_XMin
        End Get
        Set(value As Double)
            m_XMin = value
        End Set
    End Property
    Private m_XMin As Double

    Public Property XMax() As Double
        Get
            Return m_XMax
        End Get
        Set(value As Double)
            m_XMax = value
        End Set
    End Property
    Private m_XMax As Double

    Public Property XInterval() As Double
        Get
            Return m_XInterval
        End Get
        Set(value As Double)
            m_XInterval = value
        End Set
    End Property
    Private m_XInterval As Double

    Public Property YTitle() As String
        Get
            Return m_YTitle
        End Get
        Set(value As String)
            m_YTitle = value
        End Set
    End Property
    Private m_YTitle As String

    ''' <summary>
    ''' YAxisTitle is stored separately from YTitle, and setting one leaves the other unchanged.
    ''' </summary>
    Public Property YAxisTitle() As String
        Get
            Return m_YAxisTitle
        End Get
        Set(value As String)
            m_YAxisTitle = value
        End Set
    End Property
    Private m_YAxisTitle As String

    ''' <summary>
    ''' YMin, YMax and YInterval follow the same unchecked pattern as the X range and also default
    ''' to 0.
    ''' </summary>
    Public Property YMin() As Double
        Get
            Return m_YMin
        End Get
        Set(value As Double)
            m_YMin = value
        End Set
    End Property
    Private m_YMin As Double

    Public Property YMax() As Double
        Get
            Return m_YMax
        End Get
        Set(value As Double)
            m_YMax = value
        End Set
    End Property
    Private m_YMax As Double

    Public Property YInterval() As Double
        Get
            Return m_YInterval
        End Get
        Set(value As Double)
            m_YInterval = value
        End Set
    End Property
    Private m_YInterval As Double

    ''' <summary>
    ''' Defaults to Visible because Visible is the zero value of Visibility; set Collapsed or Hidden
    ''' to drop the legend.
    ''' </summary>
    Public Property LegendVisibility As Visibility

End Class

''' <summary>
''' Series are numbered 1 to 7 as separate properties rather than a collection. Adding an eighth
''' line therefore means adding a new title, color, visibility and data-point property.
''' </summary>
Public Class ChartingLineGraph
    Inherits ChartingGraph

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Line titles are auto-properties that start as Nothing.
    ''' </summary>
    Public Property Line1Title As String
    Public Property Line2Title As String
    Public Property Line3Title As String
    Public Property Line4Title As String
    Public Property Line5Title As String
    Public Property Line6Title As String
    Public Property Line7Title As String

    ''' <summary>
    ''' Colors are kept as strings and passed through unchanged; nothing in this class parses them
    ''' into brushes.
    ''' </summary>
    Public Property Line1Color() As String
        Get
            Return m_Line1Color
        End Get
        Set(value As String)
            m_Line1Color = value
        End Set
    End Property
    Private m_Line1Color As String
    Public Property Line2Color() As String
        Get
            Return m_Line2Color
        End Get
        Set(value As String)
            m_Line2Color = value
        End Set
    End Property
    Private m_Line2Color As String
    Public Property Line3Color() As String
        Get
            Return m_Line3Color
        End Get
        Set(value As String)
            m_Line3Color = value
        End Set
    End Property
    Private m_Line3Color As String
    Public Property Line4Color() As String
        Get
            Return m_Line4Color
        End Get
        Set(value As String)
            m_Line4Color = value
        End Set
    End Property
    Private m_Line4Color As String
    Public Property Line5Color() As String
        Get
            Return m_Line5Color
        End Get
        Set(value As String)
            m_Line5Color = value
        End Set
    End Property
    Private m_Line5Color As String
    Public Property Line6Color() As String
        Get
            Return m_Line6Color
        End Get
        Set(value As String)
            m_Line6Color = value
        End Set
    End Property
    Private m_Line6Color As String
    Public Property Line7Color() As String
        Get
            Return m_Line7Color
        End Get
        Set(value As String)
            m_Line7Color = value
        End Set
    End Property
    Private m_Line7Color As String

    ''' <summary>
    ''' Each line's visibility defaults to Visible, the zero value of Visibility. All seven lines
    ''' therefore count as shown until a caller hides the unused ones.
    ''' </summary>
    Public Property Line1Visibility() As Visibility
        Get
            Return m_Line1Visibility
        End Get
        Set(value As Visibility)
            m_Line1Visibility = value
        End Set
    End Property
    Private m_Line1Visibility As Visibility
    Public Property Line2Visibility() As Visibility
        Get
            Return m_Line2Visibility
        End Get
        Set(value As Visibility)
            m_Line2Visibility = value
        End Set
    End Property
    Private m_Line2Visibility As Visibility
    Public Property Line3Visibility() As Visibility
        Get
            Return m_Line3Visibility
        End Get
        Set(value As Visibility)
            m_Line3Visibility = value
        End Set
    End Property
    Private m_Line3Visibility As Visibility
    Public Property Line4Visibility() As Visibility
        Get
            Return m_Line4Visibility
        End Get
        Set(value As Visibility)
            m_Line4Visibility = value
        End Set
    End Property
    Private m_Line4Visibility As Visibility
    Public Property Line5Visibility() As Visibility
        Get
            Return m_Line5Visibility
        End Get
        Set(value As Visibility)
            m_Line5Visibility = value
        End Set
    End Property
    Private m_Line5Visibility As Visibility
    Public Property Line6Visibility() As Visibility
        Get
            Return m_Line6Visibility
        End Get
        Set(value As Visibility)
            m_Line6Visibility = value
        End Set
    End Property
    Private m_Line6Visibility As Visibility
    Public Property Line7Visibility() As Visibility
        Get
            Return m_Line7Visibility
        End Get
        Set(value As Visibility)
            m_Line7Visibility = value
        End Set
    End Property
    Private m_Line7Visibility As Visibility

    ''' <summary>
    ''' Each point list is created empty with the object, so callers can Add to it at once. The
    ''' setter may replace it with another list, including Nothing.
    ''' </summary>
    Public Property Line1DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line1DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line1DataPoints = value
        End Set
    End Property
    Private m_Line1DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line2DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line2DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line2DataPoints = value
        End Set
    End Property
    Private m_Line2DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line3DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line3DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line3DataPoints = value
        End Set
    End Property
    Private m_Line3DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line4DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line4DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line4DataPoints = value
        End Set
    End Property
    Private m_Line4DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line5DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line5DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line5DataPoints = value
        End Set
    End Property
    Private m_Line5DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line6DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line6DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line6DataPoints = value
        End Set
    End Property
    Private m_Line6DataPoints As New List(Of ChartingLineDataPoint)
    Public Property Line7DataPoints() As List(Of ChartingLineDataPoint)
        Get
            Return m_Line7DataPoints
        End Get
        Set(value As List(Of ChartingLineDataPoint))
            m_Line7DataPoints = value
        End Set
    End Property
    Private m_Line7DataPoints As New List(Of ChartingLineDataPoint)

    ''' <summary>
    ''' ChildGridItems, WomanGridItems and EDDListItems also start as empty lists and are stored as
    ''' given. This class does nothing else with their contents.
    ''' </summary>
    Public Property ChildGridItems() As List(Of ChildGridItem)
        Get
            Return m_ChildGridItems
        End Get
        Set(value As List(Of ChildGridItem))
            m_ChildGridItems = value
        End Set
    End Property
    Private m_ChildGridItems As New List(Of ChildGridItem)

    Public Property WomanGridItems() As List(Of WomanGridItem)
        Get
            Return m_WomanGridItems
        End Get
        Set(value As List(Of WomanGridItem))
            m_WomanGridItems = value
        End Set
    End Property
    Private m_WomanGridItems As New List(Of WomanGridItem)
    Public Property EDDListItems() As List(Of EDDListItem)
        Get
            Return m_EDDListItems
        End Get
        Set(value As List(Of EDDListItem))
            m_EDDListItems = value
        End Set
    End Property
    Private m_EDDListItems As New List(Of EDDListItem)
    ''' <summary>
    ''' SelectedEDD is plain text with no link in this class to EDDListItems. Setting it does not
    ''' check that it matches any item.
    ''' </summary>
    Public Property SelectedEDD() As String
        Get
            Return m_SelectedEDD
        End Get
        Set(value As String)
            m_SelectedEDD = value
        End Set
    End Property
    Private m_SelectedEDD As String
End Class
''' <summary>
''' Holds a pair of doubles; the independent one also serves as a day offset through
''' FormattedIndependentValue.
''' </summary>
Public Class ChartingLineDataPoint

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Both values default to 0 and accept any Double, including negatives and NaN.
    ''' </summary>
    Public Property DependantValue() As Double
        Get
            Return m_DependantValue
        End Get
        Set(value As Double)
            m_DependantValue = value
        End Set
    End Property
    Private m_DependantValue As Double
    Public Property IndependantValue() As Double
        Get
            Return m_IndependantValue
        End Get
        Set(value As Double)
            m_IndependantValue = value
        End Set
    End Property
    Private m_IndependantValue As Double
    ''' <summary>
    ''' IndependantValue is read as a day count added to TormevoDate, so 0 gives TormevoDate
    ''' itself and 7 gives one week later. It is worked out on every read, so it always follows the
    ''' current IndependantValue. It returns a Date, not text.
    ''' </summary>
    Public ReadOnly Property FormattedIndependentValue() As Date
        Get
            ' AddDays keeps the fraction, rounded to the millisecond, so 1.5 gives 36 hours after
            ' TormevoDate and -1 the day before. A result outside the Date range throws
            ' ArgumentOutOfRangeException.
            Return TormevoDate.AddDays(IndependantValue)
        End Get

    End Property
End Class
