Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime
Imports System.Windows

''' <summary>
''' Reflection provides useful methods for querying a variety of common .NET metadata structures. Using this Reflection API, developers can perform type, method, property, and attribute discovery operations against the running .NET runtime.
''' </summary>
Public NotInheritable Class Reflection

#Region " Constructors "

    ''' <summary>
    ''' Instantiates a new instance of the Reflection class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region " Private Shared Members "

    ''' <summary>
    ''' Returns True if the specified member name is the same as the specified filter criteria.
    ''' </summary>
    Private Shared Function MemberByNameFilter(ByVal Member As MemberInfo, ByVal FilterCriteria As Object) As Boolean

        ' Return True if the member name matches the filter criteria.
        Return (Member.Name.ToLower = DirectCast(FilterCriteria, String).ToLower)

    End Function

    Private Shared Function MemberByAttributeTypeFilter(ByVal Member As MemberInfo, ByVal FilterCriteria As Object) As Boolean

        ' Get a count of those attributes defined for Member that are of the type specified in FilterCriteria.
        Dim _Count = (From _Attribute As Object In Member.GetCustomAttributes(True)
                     Where _Attribute.GetType().FullName = DirectCast(FilterCriteria, Type).FullName).Count

        Return (_Count > 0)

    End Function

    Private Shared Function MemberFilterReturnTrue(ByVal Member As MemberInfo, ByVal ClassType As Object) As Boolean

        ' Always return True.
        Return True

    End Function

#End Region

#Region " Public Shared Members "

    Public Shared Function TypeImplementsInterface(ByVal TargetType As Type, ByVal TargetInterface As Type) As Boolean

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")
        If TargetInterface Is Nothing Then Throw New ArgumentNullException("TargetInterface", "TargetInterface cannot be Nothing.")

        ' Declare the return value.
        Dim _TypeImplementsInterface As Boolean = False

        ' Retrieve all of the available interfaces attached to TargetType.
        For Each _Interface In TargetType.GetInterfaces()

            If _Interface Is TargetInterface OrElse (TargetInterface.IsGenericTypeDefinition AndAlso _Interface.IsGenericType AndAlso _Interface.GetGenericTypeDefinition() Is TargetInterface) Then
                _TypeImplementsInterface = True
                Exit For
            End If

        Next

        Return _TypeImplementsInterface

    End Function

    ''' <summary>
    ''' Gets the <see cref="PropertyInfo"/> object that corresponds to the property of the specified type.
    ''' </summary>
    Public Shared Function FindProperty(ByVal TargetType As Type, ByVal PropertyName As String) As PropertyInfo

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")
        If String.IsNullOrEmpty(PropertyName) Then Throw New ArgumentNullException("PropertyName", "PropertyName cannot be Nothing or empty.")

        ' Get the specified property.
        Dim _PropertyFindings = TargetType.FindMembers(MemberTypes.Property, BindingFlags.Public Or BindingFlags.Instance, AddressOf MemberByNameFilter, PropertyName)

        ' Validate the search results.
        Dim _PropertyInformation As PropertyInfo = Nothing
        If _PropertyFindings.Length > 0 Then
            _PropertyInformation = _PropertyFindings(0)
        End If

        Return _PropertyInformation

    End Function

    ''' <summary>
    ''' Gets the value of the specified property from the specified source.
    ''' </summary>
    Public Shared Function GetPropertyValue(ByVal Source As Object, ByVal PropertyName As String) As Object

        Return FindProperty(Source.GetType, PropertyName).GetValue(Source, Nothing)

    End Function

    ''' <summary>
    ''' Gets the value of the specified property from the specified source.
    ''' </summary>
    Public Shared Function GetPropertyValue(ByVal Source As Object, ByVal PropertyName As String, ByVal Index As Integer) As Object

        ' Get the value of the specified property.
        Dim _PropertyValue = FindProperty(Source.GetType, PropertyName).GetValue(Source, Nothing)

        ' Get the inner value based on the type passed to the method.
        If TypeOf _PropertyValue Is Controls.ItemsControl Then

            ' _PropertyValue is derived from ItemsControl.
            Return DirectCast(_PropertyValue, Controls.ItemsControl).Items(Index)

        ElseIf TypeOf _PropertyValue Is IList Then

            ' _PropertyValue implements IList.
            Return DirectCast(_PropertyValue, IList).Item(Index)

        ElseIf TypeOf _PropertyValue Is Array Then

            ' _PropertyValue is an array of objects.
            Return DirectCast(_PropertyValue, Array).GetValue(Index)

        Else
            ' Return Nothing for any unsupported types.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns the contents of the property found in the path (e.g. firstpart.secondpart.propertyname).
    ''' </summary>
    Public Shared Function GetPropertyFromPath(Of T)(ByVal Source As Object, ByVal PropertyPath As String) As T

        Return GetPropertyFromPath(Source, PropertyPath)

    End Function

    ''' <summary>
    ''' Returns the contents of the property found in the path (e.g. firstpart.secondpart.propertyname).
    ''' </summary>
    Public Shared Function GetPropertyFromPath(ByVal Source As Object, ByVal PropertyPath As String) As Object

        Dim _Result = Source

        For Each _PropertyPart In PropertyPath.Split(".")

            Dim _PartDetails = _PropertyPart.Split("["c, "]"c)

            If _PartDetails.Length > 1 Then

                _Result = GetPropertyValue(_Result, _PartDetails(0), _PartDetails(1))

            Else

                _Result = GetPropertyValue(_Result, _PartDetails(0))

            End If

        Next

        Return _Result

    End Function

    ''' <summary>
    ''' Gets the value of the specified property from the specified source.
    ''' </summary>
    Public Shared Function GetPropertyValue(Of T)(ByVal Source As Object, ByVal PropertyName As String, ByVal Index As Integer) As T

        ' Get the value of the specified property.
        Dim _PropertyValue = FindProperty(Source.GetType, PropertyName).GetValue(Source, Nothing)

        ' Get the inner value based on the type passed to the method.
        If TypeOf _PropertyValue Is ICollection(Of T) Then

            ' _PropertyValue implements ICollection(Of T).
            Return DirectCast(_PropertyValue, ICollection(Of T)).ElementAt(Index)

        ElseIf TypeOf _PropertyValue Is IList(Of T) Then

            ' _PropertyValue implements IList(Of T).
            Return DirectCast(_PropertyValue, IList(Of T)).Item(Index)

        ElseIf TypeOf _PropertyValue Is List(Of T) Then

            ' _PropertyValue is a List(Of T).
            Return DirectCast(_PropertyValue, List(Of T)).Item(Index)

        Else
            ' Return Nothing for any unsupported types.
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Retrieves all of the properties available on the specified Type.
    ''' </summary>
    Public Shared Function FindProperties(ByVal TargetType As Type) As List(Of PropertyInfo)

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")

        ' Retrieve a list of all available properties.
        Dim _Properties = TargetType.FindMembers(MemberTypes.Property, BindingFlags.Public Or BindingFlags.Instance, AddressOf MemberFilterReturnTrue, TargetType)

        ' Transform the MemberInfo results into PropertyInfo objects.
        Dim _PropertyInformationCollection As New List(Of PropertyInfo)

        For Each _member In _Properties
            _PropertyInformationCollection.Add(_member)
        Next

        Return _PropertyInformationCollection

    End Function

    ''' <summary>
    ''' Retrieves the subset of properties on TargetType that are decorated with the specified attribute.
    ''' </summary>
    Public Shared Function FindProperties(ByVal TargetType As Type, ByVal AttributeType As Type) As List(Of PropertyInfo)

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")
        If AttributeType Is Nothing Then Throw New ArgumentNullException("AttributeType", "AttributeType cannot be Nothing.")

        ' Retrieve the properties available using the reflection overload available.
        Dim _AllProperties = FindProperties(TargetType)
        Dim _PropertiesWithAttributes As New List(Of PropertyInfo)

        ' Cycle through the collection of attributes on each returned property, adding those that have the attribute type to the result set.
        For Each _PropertyInfo As PropertyInfo In _AllProperties

            For Each _Attribute In _PropertyInfo.GetCustomAttributes(False)

                If _Attribute.GetType() Is AttributeType Then

                    ' This property has the specified attribute.
                    _PropertiesWithAttributes.Add(_PropertyInfo)
                    Exit For

                End If

            Next

        Next

        Return _PropertiesWithAttributes

    End Function

    ''' <summary>
    ''' Retrieves all of the methods available within the Type specified.
    ''' </summary>
    Public Shared Function FindMethods(ByVal TargetType As Type) As List(Of MethodInfo)

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")

        ' Retrieve all available methods on the type.
        Dim _Methods = TargetType.FindMembers(MemberTypes.Method, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public, Nothing, Nothing)

        ' Convert the reflection results from MemberInfo objects to MethodInfo objects.
        Dim _MethodCollection As New List(Of MethodInfo)

        For Each _method In _Methods
            _MethodCollection.Add(_method)
        Next

        Return _MethodCollection

    End Function

    ''' <summary>
    ''' Retrieves all of the methods of a given Type decorated with a specific attribute.
    ''' </summary>
    Public Shared Function FindMethods(ByVal TargetType As Type, ByVal AttributeFilter As Type) As List(Of MethodInfo)

        ' Validate arguments.
        If TargetType Is Nothing Then Throw New ArgumentNullException("TargetType", "TargetType cannot be Nothing.")
        If AttributeFilter Is Nothing Then Throw New ArgumentNullException("FilterCondition", "FilterCondition cannot be Nothing.")

        ' Retrieve the subset of methods declared on the target type that are decorated with the specified attribute.
        Dim _Methods = TargetType.FindMembers(MemberTypes.Method, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public, AddressOf MemberByAttributeTypeFilter, AttributeFilter)

        ' Convert the reflection results from MemberInfo objects to MethodInfo objects.
        Dim _MethodCollection As New List(Of MethodInfo)

        For Each _method In _Methods
            _MethodCollection.Add(_method)
        Next

        Return _MethodCollection

    End Function

    ''' <summary>
    ''' Retrieves the subset of types defined within the specified assembly that have the required attribute specified.
    ''' </summary>
    Public Shared Function FindTypes(ByVal AssemblyFilePath As String, ByVal RequiredAttribute As Type) As IEnumerable(Of Type)

        ' Validate arguments.
        If String.IsNullOrEmpty(AssemblyFilePath) Then Throw New ArgumentNullException("AssemblyFilePath")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        ' Simply call the type discovery method that accepts an Assembly object.
        Return FindTypes(Assembly.LoadFrom(AssemblyFilePath), RequiredAttribute)

    End Function

    ''' <summary>
    ''' Retrieves the subset of types defined within the AssemblyToSearch that have the required attribute specified.
    ''' </summary>
    Public Shared Function FindTypes(ByVal AssemblyToSearch As Assembly, ByVal RequiredAttribute As Type) As IEnumerable(Of Type)

        ' Validate arguments.
        If AssemblyToSearch Is Nothing Then Throw New ArgumentNullException("AssemblyToSearch")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        ' Get all of the Type definitions in the specified Assembly.
        Dim _TypeDefinitions = AssemblyToSearch.GetTypes
        Dim _ResultSet As New List(Of Type)

        For Each _Type In _TypeDefinitions

            For Each _attribute In _Type.GetCustomAttributes(False)

                If _attribute.GetType.FullName = RequiredAttribute.FullName Then

                    ' We found the required attribute.  Add the type to the result set.
                    _ResultSet.Add(_Type)

                    ' Once we find a required attribute on a given Type, no need to search any other attributes on the same type.
                    Exit For

                End If

            Next

        Next

        Return _ResultSet

    End Function

    ''' <summary>
    ''' Retrieves all of the attributes of the specified MethodInfo.
    ''' </summary>
    Public Shared Function FindAttributes(ByVal MethodInformation As MethodInfo) As IEnumerable(Of Attribute)

        ' Validate arguments.
        If MethodInformation Is Nothing Then Throw New ArgumentNullException("MethodInformation")

        Dim _AttributeCollection = (From _Attribute In MethodInformation.GetCustomAttributes(True)
                   Select DirectCast(_Attribute, Attribute))

        Return _AttributeCollection

    End Function

    ''' <summary>
    ''' Retrieves all of the attributes of the specified MethodInfo that are of the RequiredAttribute specified.
    ''' </summary>
    Public Shared Function FindAttributes(ByVal MethodInformation As MethodInfo, ByVal RequiredAttribute As Type) As IEnumerable(Of Attribute)

        ' Validate arguments.
        If MethodInformation Is Nothing Then Throw New ArgumentNullException("MethodInformation")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        Dim _AttributeCollection = (From _Attribute In MethodInformation.GetCustomAttributes(True)
                   Where _Attribute.GetType.FullName = RequiredAttribute.FullName
                   Select DirectCast(_Attribute, Attribute))

        Return _AttributeCollection

    End Function

    Public Shared Function FindAttribute(Of T)(ByVal PropertyInformation As PropertyInfo, ByVal RequiredAttribute As Type) As T

        ' Validate arguments.
        If PropertyInformation Is Nothing Then Throw New ArgumentNullException("PropertyInformation")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        Dim _FoundAttribute = (From _Attribute In PropertyInformation.GetCustomAttributes(True)
                   Where _Attribute.GetType.FullName = RequiredAttribute.FullName
                   Select DirectCast(_Attribute, T)).FirstOrDefault

        Return _FoundAttribute

    End Function

    ''' <summary>
    ''' Retrieves all of the attributes of the specified PropertyInfo that are of the RequiredAttribute specified.
    ''' </summary>
    Public Shared Function FindAttributes(ByVal PropertyInformation As PropertyInfo, ByVal RequiredAttribute As Type) As IEnumerable(Of Attribute)

        ' Validate arguments.
        If PropertyInformation Is Nothing Then Throw New ArgumentNullException("PropertyInformation")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        Dim _AttributeCollection = (From _Attribute In PropertyInformation.GetCustomAttributes(True)
                       Where _Attribute.GetType.FullName = RequiredAttribute.FullName
                       Select DirectCast(_Attribute, Attribute))

        Return _AttributeCollection

    End Function

    ''' <summary>
    ''' Retrieves all of the attributes of the class type specified.
    ''' </summary>
    Public Shared Function FindAttributes(ByVal ClassType As Type) As IEnumerable(Of Attribute)

        ' Validate arguments.
        If ClassType Is Nothing Then Throw New ArgumentNullException("ClassType")

        Dim _AttributeCollection = (From _Attribute In ClassType.GetCustomAttributes(True)
                   Select DirectCast(_Attribute, Attribute))

        Return _AttributeCollection

    End Function

    ''' <summary>
    ''' Retrieves all of the attributes of the class type specified that are the RequiredAttribute specified.
    ''' </summary>
    Public Shared Function FindAttributes(ByVal ClassType As Type, ByVal RequiredAttribute As Type) As IEnumerable(Of Attribute)

        ' Validate arguments.
        If ClassType Is Nothing Then Throw New ArgumentNullException("ClassType")
        If RequiredAttribute Is Nothing Then Throw New ArgumentNullException("RequiredAttribute")

        Dim _AttributeCollection = (From _Attribute In ClassType.GetCustomAttributes(True)
                                   Where _Attribute.GetType.FullName = RequiredAttribute.FullName
                                   Select DirectCast(_Attribute, Attribute))

        Return _AttributeCollection

    End Function

#End Region

End Class
