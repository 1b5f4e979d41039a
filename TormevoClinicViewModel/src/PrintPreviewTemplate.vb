Imports System.Printing

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Input


Public Class PrintPreviewTemplate : Inherits ViewModelBase

    'private class members
    Private m_ShowPopup As Boolean
    Private m_FlowDoc As FlowDocument


    Public Event ShowPopupChanged(ByVal NewValue As Boolean)
    Public Event NotificationPrinted()

    'public property which is used for generating the pop-up
    Public Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(ByVal value As Boolean)
            ' raise event only if needed
            Dim bRaise As Boolean = (Not m_ShowPopup AndAlso value) OrElse (m_ShowPopup AndAlso Not value)

            m_ShowPopup = value
            If bRaise Then
                RaiseEvent ShowPopupChanged(value)
            End If
            ' PropertyChanged fires on every assignment, unlike ShowPopupChanged.
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property

    'public property which provides the source for the flow document viewer
    Public Property FlowDoc() As FlowDocument
        Get
            Return m_FlowDoc
        End Get
        'needed to have a setter in order to prevent binding errors
        Set(ByVal value As FlowDocument)
            m_FlowDoc = value
        End Set
    End Property

    ''' <summary>
    ''' The popup starts hidden. The document is kept as given and changed in place when printing.
    ''' </summary>
    Public Sub New(ByVal _fd As FlowDocument)
        m_FlowDoc = _fd
        m_ShowPopup = False
        RaisePropertyChanged("FlowDoc")
    End Sub

    Public ReadOnly Property PrintCommand() As ICommand
        Get
            ' Each read builds a new command bound to OnPrint.
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property


    Public ReadOnly Property BPCancelCommand() As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property

    Private Sub OnPrint(ByVal Param As Object)
        'create a dialog window to display the print dialog
        Dim printDialog As New PrintDialog
        'show the dialog first so the page size reflects the chosen printer and paper
        Dim confirmed As Boolean = printDialog.ShowDialog().GetValueOrDefault()
        'set the page height and width to that of the page size to be printed
        FlowDoc.PageHeight = printDialog.PrintableAreaHeight
        FlowDoc.PageWidth = printDialog.PrintableAreaWidth
        'use 24 pixels as the minimum print margin as almost all printers support this
        FlowDoc.PagePadding = New Thickness(24, 24, 24, 24)
        'set the gap between columns to 1 pixel
        FlowDoc.ColumnGap = 1
        ' The column width below spans the whole padded page, giving one column. For example, a
        ' width of 816 gives 816 - 1 - 24 - 24 = 767.
        FlowDoc.ColumnRuleWidth = 1
        'set the column width
        FlowDoc.ColumnWidth = FlowDoc.PageWidth - FlowDoc.ColumnGap - FlowDoc.PagePadding.Left - FlowDoc.PagePadding.Right
        'check the fontfamily is set, if not set to arial
        If FlowDoc.FontFamily Is Nothing Then
            ' FontFamily takes a comma-separated fallback list, so later names apply when earlier
            ' fonts are missing.
            FlowDoc.FontFamily = New FontFamily("arial, courier, times")
        End If
        ' ShowDialog returns a nullable Boolean. Only an explicit confirmation prints, hides the
        ' popup and raises NotificationPrinted.
        If confirmed Then
            printDialog.PrintDocument((CType(FlowDoc, IDocumentPaginatorSource)).DocumentPaginator, "A Flow Document")
            ShowPopup = False
            RaiseEvent NotificationPrinted()
        End If
    End Sub

    Private Sub OnCancel(ByVal Param As Object)
        ' Cancelling only hides the popup. Page settings from an earlier print stay on the
        ' document.
        ShowPopup = False
    End Sub

End Class
