Public Class DebugItem
    ''' <summary>
    ''' This is the object that contions the information for the debugging entries.
    ''' What is basically being used is a Key/value pair for items that need to be added to 
    ''' the object' string representation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal Target As Object, ByVal Descriptor As String)
        Me.Target = Target
        Me.Descriptor = Descriptor
    End Sub

    Public Property Target As Object

    Public Property Descriptor As String

    Public Overrides Function ToString() As String
        Return Descriptor.ToString + ": " + If(Target Is Nothing, String.Empty, Target.ToString)
    End Function
End Class
