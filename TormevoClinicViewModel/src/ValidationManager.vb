' Runs the validator attributes declared on an object's properties through reflection and gathers
' their messages. ValidateProperty reads the property value once and passes the name and that
' value to each attribute that implements IValidator.
Imports System.Collections.Generic
Imports System.Reflection

Public Module ValidationManager

    ''' <summary>
    ''' With a name, runs the validator attributes of that one property; with an empty name,
    ''' those of every public non-indexed instance property. Returns all messages joined by newlines, or
    ''' Nothing when there are none.
    ''' </summary>
    Public Function Validate(ByVal name As String, ByVal instance As Object) As String
        If instance Is Nothing Then
            Throw New ArgumentNullException("instance")
        End If

        Dim instanceType As Type = instance.[GetType]()
        Dim errorList As New List(Of String)()

        If Not String.IsNullOrEmpty(name) Then
            ValidateProperty(name, instance, errorList)
        Else
            ' Messages follow the order in which reflection returns the properties, which is not
            ' guaranteed to be declaration order.
            For Each propInfo As PropertyInfo In instanceType.GetProperties(BindingFlags.Instance Or BindingFlags.[Public])
                ' Indexed properties are skipped because GetValue is called without index
                ' arguments.
                If propInfo.GetIndexParameters().Length = 0 Then
                    ValidateProperty(propInfo.Name, instance, errorList)
                End If
            Next
        End If

        If errorList.Count > 0 Then
            Return String.Join(Environment.NewLine, errorList.ToArray())
        Else
            Return Nothing
        End If
    End Function

    Private Sub ValidateProperty(ByVal name As String, ByVal instance As Object, ByVal errorList As ICollection(Of String))
        Dim instanceType As Type = instance.[GetType]()
        Dim propInfo As PropertyInfo = instanceType.GetProperty(name, BindingFlags.Instance Or BindingFlags.[Public])

        ' An unknown name adds no message, so a misspelled name passes validation.
        If propInfo Is Nothing Then
            Return
        End If

        Dim value As Object = propInfo.GetValue(instance, Nothing)
        Dim attributeList As Object() = propInfo.GetCustomAttributes(True)

        For Each attr As Attribute In attributeList
            Dim validator As IValidator = TryCast(attr, IValidator)

            If validator IsNot Nothing Then
                Dim message As String = validator.Validate(name, value)

                ' Nothing and String.Empty both count as passing, so a validator may return either
                ' one.
                If (Not String.IsNullOrEmpty(message)) Then
                    errorList.Add(message)
                End If
            End If
        Next
    End Sub

End Module
