''' <summary>
''' Extension methods to map string values to Enum items
''' </summary>
''' <remarks></remarks>
Module EnumExtensions

    ''' <summary>
    ''' AllowMultiple is False, so a member has at most one label, and GetStringValue reads only
    ''' index 0.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Field, AllowMultiple:=False)>
    Public Class StringValueAttribute
        Inherits Attribute

        Private _value As String

        Public Sub New(ByVal value As String)
            _value = value

        End Sub
        Public ReadOnly Property Value() As String
            Get
                Return _value
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Get the string value from an Enum Item
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetStringValue(value As [Enum]) As String
        ' A member without a StringValueAttribute yields Nothing.
        Dim output As String = Nothing
        Dim t As Type = value.[GetType]()

        ' value must be a single defined member. An undefined number or a combined flags value
        ' gives a ToString that is no field name, so fi is Nothing and the next line throws.
        Dim fi As System.Reflection.FieldInfo = t.GetField(value.ToString())
        Dim attributes As StringValueAttribute() = TryCast(fi.GetCustomAttributes(GetType(StringValueAttribute), False), StringValueAttribute())
        If attributes.Length > 0 Then
            output = attributes(0).Value
        End If

        Return output
    End Function

    ''' <summary>
    ''' Get the matching ENUM item from a string value
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="enumType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetEnumFromString(value As String, enumType As Type) As [Enum]
        ' The scan returns the first member whose label matches, in GetNames order. An
        ' unlabelled member yields Nothing, and VB's = treats Nothing as equal to "", so an
        ' empty or Nothing value matches the first unlabelled member.
        Dim strings As String() = System.Enum.GetNames(enumType)

        For Each s As String In strings
            Dim e As [Enum] = DirectCast([Enum].Parse(enumType, s), [Enum])
            If e.GetStringValue() = value Then
                Return e
            End If
        Next

        ' No match throws rather than returning Nothing.
        Throw New ArgumentException(String.Format("Could not find a matching item for string value {0}", value), "value")
    End Function

End Module
