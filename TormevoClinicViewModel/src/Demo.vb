' Holds the settings for one chart with up to eight data series: a chart title and note, titles
' and numeric ranges for both axes, a chart size, and a collection, title and visibility flag per
' series. Almost every setter stores the value and then calls RaisePropertyChanged, inherited from
' ViewModelBase, with the property's own name as a literal string. The eight series collections
' start out as empty, separate ObservableCollection instances, so points can be added to them
' without first assigning a collection. No member checks one value against another, so the axis
' ranges, intervals and sizes are kept exactly as callers give them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports Microsoft.Practices.Composite.Commands
Imports Tormevo.Framework.Services
Imports System.Printing
''' <summary>
''' All state lives in the private fields below, and no member reads another member's value. The
''' order in which a caller fills in the properties therefore does not change what is stored.
''' </summary>
Public Class Demo
    Inherits ViewModelBase

    ''' <summary>
    ''' Both strings start as Nothing until assigned.
    ''' </summary>
    Private m_ChartTitle As String
    Private m_ChartNote As String
    Private m_XTitle As String
    ''' <summary>
    ''' The axis bounds and interval are Doubles with no initializer, so each starts at 0. An unset
    ''' X axis therefore reads as running from 0 to 0 with step 0.
    ''' </summary>
    Private m_XMin As Double
    Private m_XMax As Double
    Private m_XInterval As Double
    ''' <summary>
    ''' Stored by XMeasurement and returned unchanged. No other member of this class reads it.
    ''' </summary>
    Private m_XMeasurement As String
    Private m_YTitle As String
    Private m_YMeasurement As String
    ''' <summary>
    ''' Same defaults as the X axis: YMin, YMax and YInterval all read 0 until set.
    ''' </summary>
    Private m_YMin As Double
    Private m_YMax As Double
    Private m_YInterval As Double
    ''' <summary>
    ''' Each series field gets its own new collection when the object is built, so the Series1 to
    ''' Series8 getters return an empty collection rather than Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private m_Series1 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series2 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series3 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series4 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series5 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series6 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series7 As New ObservableCollection(Of SelectedChartsData)
    Private m_Series8 As New ObservableCollection(Of SelectedChartsData)

    ''' <summary>
    ''' All eight visibility flags start as True, so every series counts as shown until a caller
    ''' sets its flag to False.
    ''' </summary>
    Private m_ShowSeries1 As Boolean = True
    Private m_ShowSeries2 As Boolean = True
    Private m_ShowSeries3 As Boolean = True
    Private m_ShowSeries4 As Boolean = True
    Private m_ShowSeries5 As Boolean = True
    Private m_ShowSeries6 As Boolean = True
    Private m_ShowSeries7 As Boolean = True
    Private m_ShowSeries8 As Boolean = True

    ''' <summary>
    ''' Width and height default to 0 and are not constrained here.
    ''' </summary>
    Private m_ChartWidth As Double
    Private m_ChartHeight As Double

#Region " Chart Properties "

    ''' <summary>
    ''' Every assignment raises the notification, even when the new value equals the old one.
    ''' Setting ChartWidth to 300 twice produces two "ChartWidth" notifications.
    ''' </summary>
    Public Property ChartWidth() As Double
        Get
            Return m_ChartWidth
        End Get
        Set(ByVal value As Double)
            m_ChartWidth = value
            ' The string must match the property name exactly, because listeners receive only this
            ' name to tell which value changed. A rename of the property must be mirrored here.
            RaisePropertyChanged("ChartWidth")
        End Set
    End Property

    Public Property ChartHeight() As Double
        Get
            Return m_ChartHeight
        End Get
        Set(ByVal value As Double)
            m_ChartHeight = value
            RaisePropertyChanged("ChartHeight")
        End Set
    End Property

    Public Property ChartTitle() As String
        Get
            Return m_ChartTitle
        End Get
        Set(ByVal value As String)
            m_ChartTitle = value
            RaisePropertyChanged("ChartTitle")
        End Set
    End Property

    Public Property ChartNote() As String
        Get
            Return m_ChartNote
        End Get
        Set(ByVal value As String)
            m_ChartNote = value
            RaisePropertyChanged("ChartNote")
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the value without calling RaisePropertyChanged, unlike the title and range
    ''' properties.
    ''' </summary>
    Public Property XMeasurement() As String
        Get
            Return m_XMeasurement
        End Get
        Set(ByVal value As String)
            m_XMeasurement = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the value in the same way as XMeasurement, with no RaisePropertyChanged call.
    ''' </summary>
    Public Property YMeasurement() As String
        Get
            Return m_YMeasurement
        End Get
        Set(ByVal value As String)
            m_YMeasurement = value
        End Set
    End Property

    Public Property XTitle() As String
        Get
            Return m_XTitle
        End Get
        Set(ByVal value As String)
            m_XTitle = value
            RaisePropertyChanged("XTitle")
        End Set
    End Property

    ''' <summary>
    ''' XMin and XMax are set independently and never compared. Setting XMin to 10 while XMax is
    ''' still 0 leaves a minimum above the maximum.
    ''' </summary>
    Public Property XMin() As Double
        Get
            Return m_XMin
        End Get
        Set(ByVal value As Double)
            ' The field is written before the notification is raised, so a handler that reads XMin
            ' in response already sees the new value.
            m_XMin = value
            RaisePropertyChanged("XMin")
        End Set
    End Property

    Public Property XMax() As Double
        Get
            Return m_XMax
        End Get
        Set(ByVal value As Double)
            m_XMax = value
            RaisePropertyChanged("XMax")
        End Set
    End Property

    ''' <summary>
    ''' Any Double is accepted, including 0 or a negative number.
    ''' </summary>
    Public Property XInterval() As Double
        Get
            Return m_XInterval
        End Get
        Set(ByVal value As Double)
            m_XInterval = value
            RaisePropertyChanged("XInterval")
        End Set
    End Property

    Public Property YTitle() As String
        Get
            Return m_YTitle
        End Get
        Set(ByVal value As String)
            m_YTitle = value
            RaisePropertyChanged("YTitle")
        End Set
    End Property

    ''' <summary>
    ''' Follows the same pattern as XMin: store the value, then notify with the literal name.
    ''' </summary>
    Public Property YMin() As Double
        Get
            Return m_YMin
        End Get
        Set(ByVal value As Double)
            m_YMin = value
            RaisePropertyChanged("YMin")
        End Set
    End Property

    Public Property YMax() As Double
        Get
            Return m_YMax
        End Get
        Set(ByVal value As Double)
            m_YMax = value
            RaisePropertyChanged("YMax")
        End Set
    End Property

    ''' <summary>
    ''' Like XInterval, YInterval is stored as given with no range check.
    ''' </summary>
    Public Property YInterval() As Double
        Get
            Return m_YInterval
        End Get
        Set(ByVal value As Double)
            m_YInterval = value
            RaisePropertyChanged("YInterval")
        End Set
    End Property

    ''' <summary>
    ''' Replacing the whole collection raises "Series1". Adding or removing items in the existing
    ''' collection raises no property notification here; those changes are reported only by the
    ''' ObservableCollection's own events.
    ''' </summary>
    Public Property Series1() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series1
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            ' After this assignment the old collection is no longer referenced by this object.
            ' Anything still holding the old instance will not see items added to the new one.
            m_Series1 = value
            RaisePropertyChanged("Series1")
        End Set
    End Property

    ''' <summary>
    ''' Series2 to Series8 repeat the Series1 pattern, each with its own field and its own literal
    ''' name.
    ''' </summary>
    Public Property Series2() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series2
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series2 = value
            RaisePropertyChanged("Series2")
        End Set
    End Property

    Public Property Series3() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series3
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series3 = value
            RaisePropertyChanged("Series3")
        End Set
    End Property

    Public Property Series4() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series4
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series4 = value
            RaisePropertyChanged("Series4")
        End Set
    End Property

    Public Property Series5() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series5
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series5 = value
            RaisePropertyChanged("Series5")
        End Set
    End Property

    Public Property Series6() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series6
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series6 = value
            RaisePropertyChanged("Series6")
        End Set
    End Property

    Public Property Series7() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series7
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series7 = value
            RaisePropertyChanged("Series7")
        End Set
    End Property

    Public Property Series8() As ObservableCollection(Of SelectedChartsData)
        Get
            Return m_Series8
        End Get
        Set(ByVal value As ObservableCollection(Of SelectedChartsData))
            m_Series8 = value
            RaisePropertyChanged("Series8")
        End Set
    End Property

    ''' <summary>
    ''' This is a private auto-property that serves as the backing store for Series1Title. It starts
    ''' as Nothing, unlike the collections, which start empty.
    ''' </summary>
    Private Property m_Series1Title As String
    ''' <summary>
    ''' The title is kept separately from the Series1 collection, so replacing the collection leaves
    ''' the title unchanged.
    ''' </summary>
    Public Property Series1Title() As String
        Get
            Return m_Series1Title
        End Get
        Set(ByVal value As String)
            m_Series1Title = value
            RaisePropertyChanged("Series1Title")
        End Set
    End Property

    ''' <summary>
    ''' Each series title has its own private auto-property backing store like this one.
    ''' </summary>
    Private Property m_Series2Title As String
    Public Property Series2Title() As String
        Get
            Return m_Series2Title
        End Get
        Set(ByVal value As String)
            m_Series2Title = value
            RaisePropertyChanged("Series2Title")
        End Set
    End Property

    Private Property m_Series3Title As String
    Public Property Series3Title() As String
        Get
            Return m_Series3Title
        End Get
        Set(ByVal value As String)
            m_Series3Title = value
            RaisePropertyChanged("Series3Title")
        End Set
    End Property

    Private Property m_Series4Title As String
    Public Property Series4Title() As String
        Get
            Return m_Series4Title
        End Get
        Set(ByVal value As String)
            m_Series4Title = value
            RaisePropertyChanged("Series4Title")
        End Set
    End Property

    Private Property m_Series5Title As String
    Public Property Series5Title() As String
        Get
            Return m_Series5Title
        End Get
        Set(ByVal value As String)
            m_Series5Title = value
            RaisePropertyChanged("Series5Title")
        End Set
    End Property

    Private Property m_Series6Title As String
    Public Property Series6Title() As String
        Get
            Return m_Series6Title
        End Get
        Set(ByVal value As String)
            m_Series6Title = value
            RaisePropertyChanged("Series6Title")
        End Set
    End Property

    Private Property m_Series7Title As String
    Public Property Series7Title() As String
        Get
            Return m_Series7Title
        End Get
        Set(ByVal value As String)
            m_Series7Title = value
            RaisePropertyChanged("Series7Title")
        End Set
    End Property

    ''' <summary>
    ''' This is the last backing store of the eight series titles, following the same pattern.
    ''' </summary>
    Private Property m_Series8Title As String
    Public Property Series8Title() As String
        Get
            Return m_Series8Title
        End Get
        Set(ByVal value As String)
            m_Series8Title = value
            RaisePropertyChanged("Series8Title")
        End Set
    End Property

    ''' <summary>
    ''' Changing the flag does not touch Series1 or Series1Title; the collection keeps its items
    ''' whether the flag is True or False.
    ''' </summary>
    Public Property ShowSeries1() As Boolean
        Get
            Return m_ShowSeries1
        End Get
        Set(ByVal value As Boolean)
            ' The field is assigned before the notification, so handlers reading ShowSeries1 get
            ' the updated flag.
            m_ShowSeries1 = value
            RaisePropertyChanged("ShowSeries1")
        End Set
    End Property

    Public Property ShowSeries2() As Boolean
        Get
            Return m_ShowSeries2
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries2 = value
            RaisePropertyChanged("ShowSeries2")
        End Set
    End Property

    Public Property ShowSeries3() As Boolean
        Get
            Return m_ShowSeries3
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries3 = value
            RaisePropertyChanged("ShowSeries3")
        End Set
    End Property

    Public Property ShowSeries4() As Boolean
        Get
            Return m_ShowSeries4
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries4 = value
            RaisePropertyChanged("ShowSeries4")
        End Set
    End Property

    Public Property ShowSeries5() As Boolean
        Get
            Return m_ShowSeries5
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries5 = value
            RaisePropertyChanged("ShowSeries5")
        End Set
    End Property

    Public Property ShowSeries6() As Boolean
        Get
            Return m_ShowSeries6
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries6 = value
            RaisePropertyChanged("ShowSeries6")
        End Set
    End Property

    Public Property ShowSeries7() As Boolean
        Get
            Return m_ShowSeries7
        End Get
        Set(ByVal value As Boolean)
            m_ShowSeries7 = value
            RaisePropertyChanged("ShowSeries7")
        End Set
    End Property

    ''' <summary>
    ''' This is the last of the eight visibility flags, each stored and announced under its own
    ''' name.
    ''' </summary>
    Public Property ShowSeries8() As Boolean
        Get
            Return m_ShowSeries8
        End Get
        Set(ByVal value As Boolean)
            ' Uses the same store-then-notify order as every other flag setter.
            m_ShowSeries8 = value
            RaisePropertyChanged("ShowSeries8")
        End Set
    End Property

#End Region


End Class
