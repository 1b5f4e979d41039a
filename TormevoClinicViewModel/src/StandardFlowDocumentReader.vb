''' <summary>
''' Exposes a FlowDocument for binding. The constructor replaces the initializer's document with the
''' caller's, even when the caller passes Nothing.
''' </summary>
Public Class StandardFlowDocumentReader
    Inherits ViewModelBase

    Dim m_FlowDocument As System.Windows.Documents.FlowDocument = New System.Windows.Documents.FlowDocument

    Public ReadOnly Property Document() As System.Windows.Documents.FlowDocument
        Get
            Return m_FlowDocument
        End Get
    End Property

    Public Sub New(ByVal FlowDocument As System.Windows.Documents.FlowDocument)

        m_FlowDocument = FlowDocument

    End Sub

End Class
