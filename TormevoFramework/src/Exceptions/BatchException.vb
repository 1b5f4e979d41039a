' Wraps an exception caught during batch processing together with three integer identifiers:
' policy, policy transaction and batch run. The wrapped exception's message is reused as this
' one's message, and the original exception is kept as the inner exception.
Namespace Exceptions

    <Serializable>
    Public Class BatchException
        Inherits System.Exception

#Region " Properties "

        Private m_PolicyID As Integer
        Property PolicyID() As Integer
            Get
                Return m_PolicyID
            End Get
            Set(ByVal value As Integer)
                m_PolicyID = value
            End Set
        End Property

        Private m_PolicyTransactionID As Integer
        Property PolicyTransactionID() As Integer
            Get
                Return m_PolicyTransactionID
            End Get
            Set(ByVal value As Integer)
                m_PolicyTransactionID = value
            End Set
        End Property

        Private m_BatchRunID As Integer
        Property BatchRunID() As Integer
            Get
                Return m_BatchRunID
            End Get
            Set(ByVal value As Integer)
                m_BatchRunID = value
            End Set
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Ex must not be Nothing, because Ex.Message is read when the base constructor is called.
        ''' The identifiers go through the settable properties, so callers may change them later.
        ''' </summary>
        Public Sub New(Ex As System.Exception, PolicyID As Integer, PolicyTransactionID As Integer, BatchRunID As Integer)
            MyBase.New(Ex.Message, Ex)
            Me.PolicyID = PolicyID
            Me.PolicyTransactionID = PolicyTransactionID
            Me.BatchRunID = BatchRunID
        End Sub

#End Region

    End Class

End Namespace
