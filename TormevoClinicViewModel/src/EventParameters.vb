''' <summary>
''' Bundles an event's sender and arguments with a command parameter into one object, so all three
''' can be passed on as a single value.
''' </summary>
Public Class EventParameters

    Public Property Sender() As Object
        Get
            Return _Sender
        End Get
        Set(ByVal value As System.Object)
            _Sender = value
        End Set
    End Property
    Private _Sender As Object

    Public Property EventArgs() As EventArgs
        Get
            Return _EventArgs
        End Get
        Set(ByVal value As EventArgs)
            _EventArgs = value
        End Set
    End Property
    Private _EventArgs As EventArgs

    Public Property CommandParameter() As Object
        Get
            Return _CommandParameter
        End Get
        Set(ByVal value As System.Object)
            _CommandParameter = value
        End Set
    End Property
    Private _CommandParameter As Object

    Public Sub New(ByVal sender1 As Object, ByVal e As EventArgs, ByVal param As Object)
        Me.Sender = sender1
        Me.EventArgs = e
        ' Writes the backing field directly. This has the same effect as using the
        ' CommandParameter setter, which does nothing else.
        Me._CommandParameter = param

    End Sub

End Class
