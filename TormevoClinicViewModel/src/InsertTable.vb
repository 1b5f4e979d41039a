' Backs a popup dialog for inserting a table. It offers row and column counts, border size, cell
' spacing, cell padding, alignment, border and width choices, and tracks the selected value of
' each. The constructor fills every option list and picks the defaults before any view binds. The
' OK and Cancel commands both close the popup through ShowPopup, whose setter raises
' ShowPopupChanged only on an actual change. OK first raises OKButtonPressed so a listener can
' read the current selections and build the table. The small classes at the end are the ID and
' display-name items that fill the lists.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Input
Imports Microsoft.Practices.Composite.Events
Public Class InsertTable
    Inherits ViewModelBase
    ''' <summary>
    ''' Raised by the OK command before the popup is closed, so handlers still see ShowPopup as True
    ''' and can read every selected value.
    ''' </summary>
    Public Event OKButtonPressed()
    ''' <summary>
    ''' Carries the new ShowPopup value and is raised only when that value actually changes.
    ''' </summary>
    Public Event ShowPopupChanged(ByVal NewValue As Boolean)

    ''' <summary>
    ''' Initialize never fills this list, so it stays Nothing until a caller assigns one. Its
    ''' setter, like SelectedStyle's, raises no change notification.
    ''' </summary>
    Private m_TableStylesList As List(Of TableStyle)
    Public Property TableStylesList() As List(Of TableStyle)
        Get
            Return m_TableStylesList
        End Get
        Set(ByVal value As List(Of TableStyle))
            m_TableStylesList = value
        End Set
    End Property

    Private m_SelectedStyle As TableStyle
    Public Property SelectedStyle() As TableStyle
        Get
            Return m_SelectedStyle
        End Get
        Set(ByVal value As TableStyle)
            m_SelectedStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Holds 1 to 10 after construction. The setter raises no PropertyChanged, so a bound view will
    ''' not notice a replaced list; the same holds for NumberOfRows.
    ''' </summary>
    Private m_NumberOfColumns As List(Of Integer)
    Public Property NumberOfColumns() As List(Of Integer)
        Get
            Return m_NumberOfColumns
        End Get
        Set(ByVal value As List(Of Integer))
            m_NumberOfColumns = value
        End Set
    End Property

    Private m_NumberOfRows As List(Of Integer)
    Public Property NumberOfRows() As List(Of Integer)
        Get
            Return m_NumberOfRows
        End Get
        Set(ByVal value As List(Of Integer))
            m_NumberOfRows = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1, the first entry of NumberOfColumns. Setting it raises no change notification,
    ''' and the same is true of SelectedNumberOfRows.
    ''' </summary>
    Private m_SelectedNumberOfColumns As Integer
    Public Property SelectedNumberOfColumns() As Integer
        Get
            Return m_SelectedNumberOfColumns
        End Get
        Set(ByVal value As Integer)
            m_SelectedNumberOfColumns = value
        End Set
    End Property

    Private m_SelectedNumberOfRows As Integer
    Public Property SelectedNumberOfRows() As Integer
        Get
            Return m_SelectedNumberOfRows
        End Get
        Set(ByVal value As Integer)
            m_SelectedNumberOfRows = value
        End Set
    End Property

    Private m_ShowPopup As Boolean
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get

        Set(ByVal value As Boolean)
            ' True exactly when the new value differs from the stored one, in either direction, so
            ' setting the same value twice raises ShowPopupChanged only once. It must be computed
            ' before the field is overwritten.
            Dim IsUserClosingPopup As Boolean = (Not m_ShowPopup AndAlso value) OrElse (m_ShowPopup AndAlso Not value)
            m_ShowPopup = value
            If IsUserClosingPopup Then RaiseEvent ShowPopupChanged(value)
            ' PropertyChanged is raised on every set, even when the value is unchanged.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    Private m_StylePreviewFlowDoc As String
    Public Property StylePreviewFlowDoc() As String
        Get
            Return m_StylePreviewFlowDoc
        End Get

        Set(ByVal value As String)
            m_StylePreviewFlowDoc = value
            RaisePropertyChanged("StylePreviewFlowDoc")
        End Set
    End Property


    ' HTML Property Variables
    Private m_SizeOptions As New List(Of BorderSizeOption)
    ''' <summary>
    ''' Each option list is created together with the object, so Initialize can add to it directly.
    ''' Replacing a list through its property raises PropertyChanged.
    ''' </summary>
    Private m_SpacingOptions As New List(Of CellspacingOption)
    Private m_PaddingOptions As New List(Of CellpaddingOption)
    Private m_AlignmentOptions As New List(Of AlignmentOption)
    Private m_BorderOptions As New List(Of BorderOption)
    Private m_WidthOptions As New List(Of WidthOption)

    ' HTML Property Lists
    Public Property SizeOptions() As List(Of BorderSizeOption)
        Get
            Return m_SizeOptions
        End Get
        Set(ByVal value As List(Of BorderSizeOption))
            m_SizeOptions = value
            RaisePropertyChanged("SizeOptions")
        End Set
    End Property

    Public Property SpacingOptions() As List(Of CellspacingOption)
        Get
            Return m_SpacingOptions
        End Get
        Set(ByVal value As List(Of CellspacingOption))
            m_SpacingOptions = value
            RaisePropertyChanged("SpacingOptions")
        End Set
    End Property

    Public Property PaddingOptions() As List(Of CellpaddingOption)
        Get
            Return m_PaddingOptions
        End Get
        Set(ByVal value As List(Of CellpaddingOption))
            m_PaddingOptions = value
            RaisePropertyChanged("PaddingOptions")
        End Set
    End Property

    Public Property AlignmentOptions() As List(Of AlignmentOption)
        Get
            Return m_AlignmentOptions
        End Get
        Set(ByVal value As List(Of AlignmentOption))
            m_AlignmentOptions = value
            RaisePropertyChanged("AlignmentOptions")
        End Set
    End Property

    Public Property BorderOptions() As List(Of BorderOption)
        Get
            Return m_BorderOptions
        End Get
        Set(ByVal value As List(Of BorderOption))
            m_BorderOptions = value
            RaisePropertyChanged("BorderOptions")
        End Set
    End Property

    ' HTML Property Selected Values
    Private m_SelectedSize As BorderSizeOption
    Private m_SelectedSpacing As CellspacingOption
    Private m_SelectedPadding As CellpaddingOption
    Private m_SelectedAlignment As AlignmentOption
    Private m_SelectedBorder As BorderOption

    Public Property WidthOptions() As List(Of WidthOption)
        Get
            Return m_WidthOptions
        End Get
        Set(ByVal value As List(Of WidthOption))
            m_WidthOptions = value
            RaisePropertyChanged("WidthOptions")
        End Set
    End Property

    ''' <summary>
    ''' Initialize replaces this with the last width option (100%), so this initial instance is
    ''' never what a view first sees.
    ''' </summary>
    Private m_SelectedWidth As New WidthOption

    ''' <summary>
    ''' Gets/sets the selected size option
    ''' </summary>
    Public Property SelectedSize() As BorderSizeOption
        Get
            Return m_SelectedSize
        End Get
        Set(ByVal value As BorderSizeOption)
            m_SelectedSize = value
            RaisePropertyChanged("SelectedSize")
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the selected spacing option
    ''' </summary>
    Public Property SelectedSpacing() As CellspacingOption
        Get
            Return m_SelectedSpacing
        End Get
        Set(ByVal value As CellspacingOption)
            m_SelectedSpacing = value
            RaisePropertyChanged("SelectedSpacing")
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the selected padding option
    ''' </summary>
    Public Property SelectedPadding() As CellpaddingOption
        Get
            Return m_SelectedPadding
        End Get
        Set(ByVal value As CellpaddingOption)
            m_SelectedPadding = value
            RaisePropertyChanged("SelectedPadding")
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the selected alignment option
    ''' </summary>
    Public Property SelectedAlignment() As AlignmentOption
        Get
            Return m_SelectedAlignment
        End Get
        Set(ByVal value As AlignmentOption)
            m_SelectedAlignment = value
            RaisePropertyChanged("SelectedAlignment")
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the selected border option
    ''' </summary>
    Public Property SelectedBorder() As BorderOption
        Get
            Return m_SelectedBorder
        End Get
        Set(ByVal value As BorderOption)
            m_SelectedBorder = value
            RaisePropertyChanged("SelectedBorder")
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the selected width option
    ''' </summary>
    Public Property SelectedWidth() As WidthOption
        Get
            Return m_SelectedWidth
        End Get
        Set(ByVal value As WidthOption)
            m_SelectedWidth = value
            RaisePropertyChanged("SelectedWidth")
        End Set
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()
        ' All lists and defaults are set here, before any view can bind.
        Initialize()
    End Sub

    ''' <summary>
    ''' Function used to initialize required data collection
    ''' </summary>
    Private Sub Initialize()

        ' The selections below are written to the backing fields directly, so no PropertyChanged
        ' events fire during construction.
        m_NumberOfColumns = New List(Of Integer)
        m_NumberOfRows = New List(Of Integer)
        Dim _cellpadding As New CellpaddingOption
        Dim _cellspacing As New CellspacingOption
        Dim _size As New BorderSizeOption()
        Dim _alignment As AlignmentOption
        Dim _border As BorderOption
        Dim _width As WidthOption

        ' Counter runs from 0 to 10 inclusive. Size, spacing and padding each get 11 entries whose
        ' ID equals the point count: Counter 3 gives ID 3 and Name "3 pt". Rows and columns skip 0
        ' and get 1 to 10.
        For Counter = 0 To 10
            If Counter > 0 Then
                m_NumberOfColumns.Add(Counter)
                m_NumberOfRows.Add((Counter))
            End If

            ' Fresh instances are made on every pass; reusing one object would leave each list
            ' holding the same item eleven times.
            _cellpadding = New CellpaddingOption
            _cellspacing = New CellspacingOption
            _size = New BorderSizeOption

            _size.ID = Counter
            _size.Name = CStr(Counter) & " pt"
            m_SizeOptions.Add(_size)

            _cellspacing.ID = Counter
            _cellspacing.Name = CStr(Counter) & " pt"
            m_SpacingOptions.Add(_cellspacing)

            _cellpadding.ID = Counter
            _cellpadding.Name = CStr(Counter) & " pt"
            m_PaddingOptions.Add(_cellpadding)
        Next

        ' First() would throw on an empty list, but the loop above has just filled these lists.
        ' The defaults are therefore 1 column, 1 row, and the 0 pt entries for padding, size and
        ' spacing.
        m_SelectedNumberOfColumns = m_NumberOfColumns.First()
        m_SelectedNumberOfRows = m_NumberOfRows.First
        m_SelectedPadding = m_PaddingOptions.First()
        m_SelectedSize = m_SizeOptions.First()
        m_SelectedSpacing = m_SpacingOptions.First()

        ' HorizontalAlignmentEnumeration Options
        _alignment = New AlignmentOption
        _alignment = New AlignmentOption
        ' Alignment items carry only a Name, so the text Center, Left or Right is what identifies
        ' the choice. Center is added first and becomes the default.
        _alignment.Name = "Center"
        m_AlignmentOptions.Add(_alignment)

        _alignment = New AlignmentOption
        _alignment.Name = "Left"
        m_AlignmentOptions.Add(_alignment)

        _alignment = New AlignmentOption
        _alignment.Name = "Right"
        m_AlignmentOptions.Add(_alignment)
        m_SelectedAlignment = m_AlignmentOptions.First()

        ' Border Options
        _border = New BorderOption
        ' Border choices use IDs 0 to 5 in list order. The default is the first entry, ID 0, No
        ' Border.
        _border.ID = 0
        _border.Name = "No Border"
        m_BorderOptions.Add(_border)

        _border = New BorderOption
        _border.ID = 1
        _border.Name = "All Borders"
        m_BorderOptions.Add(_border)

        _border = New BorderOption
        _border.ID = 2
        _border.Name = "Bottom Border"
        m_BorderOptions.Add(_border)

        _border = New BorderOption
        _border.ID = 3
        _border.Name = "Top Border"
        m_BorderOptions.Add(_border)

        _border = New BorderOption
        _border.ID = 4
        _border.Name = "Left Border"
        m_BorderOptions.Add(_border)

        _border = New BorderOption
        _border.ID = 5
        _border.Name = "Right Border"
        m_BorderOptions.Add(_border)
        m_SelectedBorder = m_BorderOptions.First()

        ' Width Options
        _width = New WidthOption
        ' Width IDs are the percentage itself, 10 to 100 in steps of 10, matching the Name text.
        _width.ID = 10
        _width.Name = "10%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 20
        _width.Name = "20%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 30
        _width.Name = "30%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 40
        _width.Name = "40%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 50
        _width.Name = "50%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 60
        _width.Name = "60%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 70
        _width.Name = "70%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 80
        _width.Name = "80%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 90
        _width.Name = "90%"
        m_WidthOptions.Add(_width)

        _width = New WidthOption
        _width.ID = 100
        _width.Name = "100%"
        m_WidthOptions.Add(_width)
        ' Last() picks the 100% entry as the default width.
        m_SelectedWidth = m_WidthOptions.Last()
    End Sub

    ''' <summary>
    ''' Function used to insert table as per the the selected table properties 
    ''' </summary>
    Private Sub OnOkButtonPressed(ByVal param As Object)
        ' Order matters here. The event fires while the popup is still open; then setting
        ' ShowPopup to False raises ShowPopupChanged(False) if the popup was shown.
        RaiseEvent OKButtonPressed()
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Handles close button click event
    ''' </summary>
    Private Sub OnCancel(ByVal param As Object)
        ' Closes without raising OKButtonPressed. If the popup was already closed, only
        ' PropertyChanged is raised.
        ShowPopup = False
    End Sub

    ''' <summary>
    ''' Command for Cancel button
    ''' </summary>
    Public ReadOnly Property CancelCommand() As ICommand
        Get
            ' Each read builds a new RelayCommand around OnCancel rather than reusing one
            ' instance.
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property


    ''' <summary>
    ''' Command for OK button
    ''' </summary>
    Public ReadOnly Property OkCommand() As ICommand
        Get
            ' Like CancelCommand, this returns a new command instance on every read.
            Return New RelayCommand(AddressOf OnOkButtonPressed)
        End Get
    End Property
End Class

''' <summary>
''' Class for TableStyle
''' </summary>
Public Class TableStyle
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

    Private m_Content As String
    Public Property Content() As String
        Get
            Return m_Content
        End Get
        Set(ByVal value As String)
            m_Content = value
        End Set
    End Property
End Class

''' <summary>
''' Class for table alignment option
''' </summary>
Public Class AlignmentOption
    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class

''' <summary>
''' Class for BorderSizeOption
''' </summary>
Public Class BorderSizeOption
    ''' <summary>
    ''' In the size list, ID is the point count 0 to 10 and Name is its display text, such as "4
    ''' pt".
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class

''' <summary>
''' Class for BorderOption
''' </summary>
Public Class BorderOption
    ''' <summary>
    ''' ID is the border code 0 to 5 assigned in Initialize, and Name is the label shown to the
    ''' user.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class

''' <summary>
''' Class for CellpaddingOption
''' </summary>
Public Class CellpaddingOption
    ''' <summary>
    ''' ID is the padding in points, 0 to 10, as filled by Initialize.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class

''' <summary>
''' Class for CellspacingOption
''' </summary>
Public Class CellspacingOption
    ''' <summary>
    ''' ID is the spacing in points, 0 to 10, as filled by Initialize.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class

''' <summary>
''' Class for WidthOption
''' </summary>
Public Class WidthOption
    ''' <summary>
    ''' ID holds the width percentage, 10 to 100, as filled by Initialize.
    ''' </summary>
    Private m_ID As Integer
    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Private m_Name As String
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property
End Class
