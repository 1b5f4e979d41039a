Namespace Tormevo.Model
    ''' <summary>
    ''' Vendor Event record, as the view models read it.
    ''' </summary>
    Public Class VendorEvent
        Inherits ModelBase

        Public Property EventDate As Date
        Public Property EventType As VendorEventType
        Public Property VendorID As Integer
        Public Property LongDescription As String
        Public Property EventTypeString As String
        Public Property ShortDescription As String
        Public Property Status As String

        ''' <summary>The StringValue of every event type, in declaration order.</summary>
        Public Shared ReadOnly Property VendorEventTypesAsStrings As List(Of String)
            Get
                Return [Enum].GetValues(GetType(VendorEventType)).Cast(Of [Enum]).Select(Function(t) Framework.ExtensionMethods.StringValue(t)).ToList()
            End Get
        End Property
    End Class
End Namespace
