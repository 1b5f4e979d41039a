Imports System.ComponentModel
Imports System.Reflection
Imports System.Linq.Expressions
Imports Tormevo.Framework

''' <summary>
''' Class containing extension method for this assembly.
''' </summary>
''' <remarks>
'''   Some Class extension can be used inside base class constructor in order to define specific ViewModel behavior.
''' </remarks>
Module ViewModelExtentionMethods

#Region "System String & Char type extention"

    ''' <summary>
    ''' Remove all character in a specified collection from String value 
    ''' </summary>
    ''' <param name="StringValue">The String to evaluate.</param>
    ''' <param name="StringValuesToRemove">The collection to remove from string value.</param>
    ''' <returns>The original String with all char from collection removed.</returns>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function RemoveStrings(ByRef StringValue As String, ByVal StringValuesToRemove As IEnumerable(Of String)) As String
        'Return parameter in case of error 
        If StringValue Is Nothing Then
            ' StringValue is ByRef, so the caller's variable is also set to empty here and is
            ' changed by the replacements below.
            StringValue = String.Empty
            Return StringValue
        End If

        'Search for value in string value
        For Each value As String In StringValuesToRemove
            ' Removals apply in list order to the running result: "abc" with {"b", "ac"}
            ' becomes "ac", then empty. Entries must not be Nothing or empty, since
            ' String.Replace rejects both.
            StringValue = StringValue.Replace(value, String.Empty)
        Next

        Return StringValue
    End Function

    ''' <summary>
    ''' Indicates if a String value is null or empty.
    ''' </summary>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function IsNullOrEmpty(ByVal value As String) As Boolean
        ' As an extension method, this can be called on a Nothing string and returns True.
        If value Is Nothing Then
            Return True
        End If
        Return String.IsNullOrEmpty(value)
    End Function

    ''' <summary>
    ''' Returns a string containing a specified number of characters from the right side of a string.
    ''' </summary>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function Right(ByVal value As String, ByVal length As Integer) As String
        ' length must be between 0 and the string length, or Substring throws. For example,
        ' "hello".Right(3) gives "llo".
        Return value.Substring(value.Length - length, length)
    End Function

    ''' <summary>
    ''' Returns a string containing a specified number of characters from the left side of a string.
    ''' </summary>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function Left(ByVal value As String, ByVal length As Integer) As String
        ' Length is clamped to the string, so "hi".Left(5) gives "hi". A negative length still
        ' throws.
        Return value.Substring(0, Math.Min(length, value.Length))
    End Function

    ''' <summary>
    ''' Removes characters from the right side of a string.
    ''' </summary>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function TruncateRight(ByRef value As String, ByVal length As Integer) As String
        ' Drops the last length characters: "hello".TruncateRight(2) gives "hel". A length
        ' above the string length throws. The ByRef string is not modified.
        Return value.Substring(0, value.Length - length)
    End Function

    ''' <summary>
    ''' Removes characters from the left side of a string.
    ''' </summary>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function TruncateLeft(ByRef value As String, ByVal length As Integer) As String
        ' Clamped like Left: "hello".TruncateLeft(2) gives "llo", and TruncateLeft(9) gives an
        ' empty string.
        Return value.Remove(0, Math.Min(length, value.Length))
    End Function

#End Region


#Region "DataType Attribute Extentions"

    ''' <summary>
    ''' Get the first class property with corresponding Attribute Type and matching condition.
    ''' </summary>
    ''' <typeparam name="AttributeType">The type of attribute to look for.</typeparam>
    ''' <param name="SourceClass">The class to browse for attribute.</param>
    ''' <param name="Predicate">The condition to match for attribute value.</param>
    ''' <returns>The first property value that respect search condition. Return nothing if no value match condition.</returns>
    ''' <remarks>The property must be declared as public property of the specified class.</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function FirstWithAttributeCondition(Of AttributeType As Attribute)(ByVal SourceClass As Object, ByVal Predicate As Func(Of AttributeType, Boolean)) As Object

        ' Nothing is returned both when no attribute matches and when the matching property
        ' holds Nothing. Which match counts as first depends on the order FindProperties
        ' returns.
        For Each prop As PropertyInfo In Tormevo.Framework.Reflection.FindProperties(SourceClass.GetType, GetType(AttributeType))
            For Each customAttribute As AttributeType In Tormevo.Framework.Reflection.FindProperty(SourceClass.GetType, prop.Name).GetCustomAttributes(True).OfType(Of AttributeType)()
                If Predicate.Invoke(customAttribute) Then
                    Return prop.GetValue(SourceClass, Nothing)
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Get all class properties with corresponding Attribute Type and matching condition.
    ''' </summary>
    ''' <typeparam name="AttributeType">The type of attribute to look for.</typeparam>
    ''' <typeparam name="T">The return type specified.</typeparam>
    ''' <param name="SourceClass">The class to browse for attribute.</param>
    ''' <param name="Predicate">The condition to match for attribute value.</param>
    ''' <returns>An array of property value of specified return type, that respect search condition. Return empty IEnumerable if no value match condition.</returns>
    ''' <remarks>It is necessary to declare all properties as public property.</remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Function WhereAttribute(Of AttributeType As Attribute, T)(ByVal SourceClass As Object, ByVal Predicate As Func(Of AttributeType, Boolean)) As IEnumerable(Of T)
        Dim lResult As IList(Of T) = New List(Of T)
        For Each prop As PropertyInfo In Tormevo.Framework.Reflection.FindProperties(SourceClass.GetType, GetType(AttributeType))
            ' A property adds one entry per matching attribute instance, so it can appear more
            ' than once.
            For Each customAttribute As AttributeType In Tormevo.Framework.Reflection.FindProperty(SourceClass.GetType, prop.Name).GetCustomAttributes(True).OfType(Of AttributeType)()
                If Predicate.Invoke(customAttribute) Then
                    ' The value is converted to T when added, and an incompatible value
                    ' throws.
                    Dim value As Object = prop.GetValue(SourceClass, Nothing)
                    lResult.Add(value)
                End If
            Next
        Next
        Return lResult
    End Function

#End Region

    ''' <summary>
    ''' Gets the description on an enum value through reflection
    ''' </summary>
    ''' <remarks>
    ''' en.GetDescription()
    ''' </remarks>
    ''' <returns>String containing the description from attribute, 
    ''' or the ToString value of the enum if no description attribute</returns>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetDescription(ByVal en As [Enum]) As String

        ' For a value with no named member, such as an undefined number, ToString gives digits
        ' and GetMember finds nothing. The fallback below then returns that text, e.g. "7".
        Dim memberInfo() As MemberInfo = _
            en.GetType().GetMember(en.ToString)

        If (memberInfo IsNot Nothing) AndAlso (memberInfo.Length > 0) Then

            Dim attrs() As Object = _
                memberInfo(0).GetCustomAttributes( _
                GetType(DescriptionAttribute), False)

            If (attrs IsNot Nothing) And (attrs.Length > 0) Then

                ' Pull out the description value
                Return CType(attrs(0), DescriptionAttribute).Description
            End If
        End If

        ' If we have no description attribute, just return the ToString value of the enum
        Return en.ToString()

    End Function

End Module
