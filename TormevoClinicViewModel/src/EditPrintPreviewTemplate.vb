' Provides a popup view model that prints a FlowDocument, which is either passed in directly or
' parsed from a XAML string. OnPrint parses DocumentXml when it is set and shows the print dialog.
' It then sizes the document to the chosen printable area as one column and prints only when the
' dialog is confirmed, closing the popup. Cancel only closes the popup.
Imports Tormevo.Model
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Xml
Imports System.Windows.Documents
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Media
Imports Tormevo.Framework.Printing
Imports Tormevo.Framework

Public Class EditPrintPreviewTemplate

    Inherits ViewModelBase
#Region "Private variables"

    Private m_ShowPopup As Boolean
    ''' <summary>
    ''' Starts as an empty document, so the string constructor has nothing to print until OnPrint
    ''' parses DocumentXml.
    ''' </summary>
    Private m_FlowDoc As New FlowDocument
    Private m_CommunicationTemplate As New CommunicationTemplate
    Private m_CommunicationTemplateTypeID As Int32
    Private m_DocumentXml As String

#End Region

#Region "Public properties"

    Property ShowPopup() As Boolean
        Get
            Return m_ShowPopup
        End Get
        Set(value As Boolean)
            m_ShowPopup = value
            RaisePropertyChanged("ShowPopup")
        End Set
    End Property
    Property DocumentXml() As String
        Get
            Return m_DocumentXml
        End Get
        Set(value As String)
            m_DocumentXml = value
        End Set
    End Property

    Property FlowDoc() As FlowDocument
        Get
            Return m_FlowDoc
        End Get
        Set(value As FlowDocument)
            m_FlowDoc = value
        End Set
    End Property

    ''' <summary>
    ''' Always False, so any binding to it leaves the document editable.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(ByVal _fd As FlowDocument)
        m_FlowDoc = _fd
        RaisePropertyChanged("FlowDoc")

    End Sub

    Public Sub New(ByVal _documentXAML As String)
        m_DocumentXml = _documentXAML
    End Sub
#End Region

#Region "Commands"
    Public ReadOnly Property PrintCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnPrint)
        End Get
    End Property
    Public ReadOnly Property BPCancelCommand As ICommand
        Get
            Return New RelayCommand(AddressOf OnCancel)
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Calls the print dialog and will populate the related files
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <remarks></remarks>
    Private Sub OnPrint(Param As Object)

        If DocumentXml IsNot Nothing Then
            Dim sr As StringReader = New StringReader(DocumentXml)
            Dim xr As XmlReader = XmlReader.Create(sr)
            ' The XAML root must be a FlowDocument. TryCast returns Nothing for any other root,
            ' and the property assignments below need a document.
            m_FlowDoc = TryCast(XamlReader.Load(xr), FlowDocument)
        End If
        Dim pd As New PrintDialog()
        Dim dialogResult As Boolean? = pd.ShowDialog()
        ' The page is sized to the printable area of the printer and paper chosen in the dialog.
        m_FlowDoc.PageHeight = pd.PrintableAreaHeight
        m_FlowDoc.PageWidth = pd.PrintableAreaWidth
        ' WPF measures in device-independent units of 1/96 inch, so this is a quarter-inch margin
        ' on every side.
        m_FlowDoc.PagePadding = New Thickness(24, 24, 24, 24)
        m_FlowDoc.ColumnGap = 1
        m_FlowDoc.ColumnRuleWidth = 1
        ' One column fills the page. With a printable width of 816, the column is 816 − 1 − 24 −
        ' 24 = 767.
        m_FlowDoc.ColumnWidth = FlowDoc.PageWidth - FlowDoc.ColumnGap - FlowDoc.PagePadding.Left - FlowDoc.PagePadding.Right
        ' A comma-separated family name lets WPF fall back to the next font when the first is not
        ' available.
        m_FlowDoc.FontFamily = New FontFamily("arial, courier, times")

        ' A cancelled or closed dialog gives False or Nothing, and either one skips printing. The
        ' layout changes above are applied in every case.
        If dialogResult = True Then
            ' The text is the job description shown in the print queue.
            pd.PrintDocument(CType(m_FlowDoc, IDocumentPaginatorSource).DocumentPaginator, "A Flow Document")
            ShowPopup = False
        End If

    End Sub

    ''' <summary>
    ''' Closes the popup since the user clicked cancel
    ''' </summary>
    ''' <param name="Param"></param>
    ''' <remarks></remarks>
    Private Sub OnCancel(Param As Object)
        ShowPopup = False
    End Sub

#End Region

End Class
