Imports System.ServiceModel
Imports System.Text

''' <summary>
''' Generates Visual Basic text for service wrappers from service contracts.
''' GenerateServiceClassWrapper takes an interface type and yields one entry per method, which at
''' present is just each method name followed by a newline. GetString instead reads an interface
''' source file line by line. For each signature that directly follows an OperationContract
''' attribute, it emits a member that implements that interface member, recreates the client when
''' its channel is faulted, and forwards the call to m_Svc with the same arguments. The nested
''' Parameter class turns one parameter declaration into the argument name used in that forwarded
''' call.
''' </summary>
Public Module DataServiceWrapperGeneration

    Public Function GenerateServiceClassWrapper(inter As Type) As String()
        Dim ReturnArray As New List(Of String)
        ' Only interfaces are accepted; any other type raises an exception before any text is
        ' built.
        If Not inter.IsInterface Then Throw New Exception("The type must be an Interface")

        For Each meth As System.Reflection.MethodInfo In inter.GetMethods
            ReturnArray.Add(GenerateServiceCallWrapper(meth))
        Next

        Return ReturnArray.ToArray
    End Function

    Public Function GenerateServiceCallWrapper(method As System.Reflection.MethodInfo) As String

        Return method.Name & vbNewLine
    End Function

    Private Class Parameter
        Public Name As String
        Public IsOfTypeIList As Boolean = False
        Public IsValid As Boolean = True
        Sub New(Definition As String)
            ' A blank piece, such as the one produced for an empty parameter list, is marked
            ' invalid and leaves Name unset.
            If String.IsNullOrEmpty(Definition.Trim) Then
                IsValid = False
                Exit Sub
            End If
            Definition = Definition.Remove("ByVal ").Remove("ByRef ").Remove("Optional")
            ' Name is the text before the first space of the trimmed declaration, so a declaration
            ' like "items As IList(Of Integer)" yields "items".
            Name = Definition.Trim.Substring(0, Definition.Trim.IndexOf(" "))

            ' IList parameters are flagged so that the generated call appends .ToList() to that
            ' argument.
            If Definition.Contains("IList") And Definition.Contains("(Of ") Then
                IsOfTypeIList = True
            Else
                Name = Name.Remove("()")
            End If
        End Sub
    End Class

    Public Function GetString(DataServiceType As String) As String
        Dim result As New StringBuilder

        ' The source file is chosen by wrapping DataServiceType as I<type>DataService.vb, and the
        ' same interface name appears in each emitted Implements clause.
        Using sr As New System.IO.StreamReader("C:\Dev\nc-xr\Tormevo.Model\DataServices\I" + DataServiceType + "DataService.vb")
        Dim SystemLine As String = sr.ReadLine
        Dim Found As Boolean = False
        Dim FunctionName As String = String.Empty
        Dim IsFunction As Boolean
        Dim Parameters As New List(Of Parameter)
        Dim FirstLine() As String = Nothing
        Do Until SystemLine Is Nothing
            ' Found is set while reading the previous line, so only the line directly after an
            ' OperationContract attribute is parsed as a signature; Found is cleared again once
            ' that member has been emitted.
            If Found Then
                Parameters.Clear()
                Dim isList As Boolean = False
                Array.Resize(FirstLine, 0)
                Dim tCurrentParameter As Integer = 1
                ' Lines ending in an underscore continue on the next line, so they are joined
                ' before the signature is parsed.
                Do While SystemLine.Trim.EndsWith("_")
                    SystemLine = SystemLine.Remove(" _") & sr.ReadLine.TrimStart
                Loop
                IsFunction = SystemLine.TrimStart.StartsWith("Function")
                ' For a signature ending in ")", the text after the last closing parenthesis is
                ' inspected; for example, "Function GetAll() As IList(Of Foo)" gives " As IList(Of
                ' Foo", so the returned value is converted with .ToList().
                If SystemLine.EndsWith(")") Then
                    Dim ReturnClause As String = SystemLine.Substring(0, SystemLine.Length - 1)
                    ReturnClause = ReturnClause.Substring(ReturnClause.LastIndexOf(")") + 1)
                    isList = ReturnClause.Contains("IList")
                End If
                FunctionName = SystemLine.Trim()
                ' FunctionName is the text between the first space and the first "(", e.g.
                ' "GetAll" from "Function GetAll(".
                FunctionName = FunctionName.Substring(FunctionName.IndexOf(" ") + 1)
                FunctionName = FunctionName.Substring(0, FunctionName.IndexOf("("))
                result.Append(vbTab & vbTab & SystemLine.TrimStart)
                result.Append(" Implements I" & DataServiceType & "DataService." & FunctionName)
                result.Append(vbNewLine)
                Dim tempParameters As String = SystemLine.Trim
                tempParameters = tempParameters.Substring(tempParameters.IndexOf("(") + 1)
                If IsFunction Then
                    Try
                        ' If the signature has no ") As", Substring receives -1 and throws; the
                        ' exception is swallowed and the remaining text is kept unchanged.
                        tempParameters = tempParameters.Substring(0, tempParameters.LastIndexOf(") As"))
                    Catch ex As Exception
                    End Try
                Else
                    tempParameters = tempParameters.Substring(0, tempParameters.LastIndexOf(")"))
                End If
                Dim tCloseParenthesis As Integer = 0
                Dim tCurrentParameterText As String = String.Empty
                If tempParameters.StartsWith(")") = False Then
                    ' Parameters are split on commas only at parenthesis depth zero, so a comma
                    ' inside a nested type argument stays with its parameter.
                    Do Until tempParameters.Length = 0
                        Dim tCurrentChar As String = tempParameters.Substring(0, 1)
                        tempParameters = tempParameters.Substring(1)
                        If tCurrentChar = "(" Then
                            tCloseParenthesis += 1
                        End If
                        If tCurrentChar = ")" Then
                            tCloseParenthesis -= 1
                        End If
                        If tCurrentChar = "," And tCloseParenthesis = 0 Then
                            Parameters.Add(New Parameter(tCurrentParameterText))
                            tCurrentParameterText = ""
                        Else
                            tCurrentParameterText = tCurrentParameterText & tCurrentChar
                        End If
                    Loop
                    ' The last parameter has no trailing comma, so it is added after the loop
                    ' ends.
                    Parameters.Add(New Parameter(tCurrentParameterText))
                End If
                ' The generated body first rebuilds the client when its channel is in the Faulted
                ' state, so the forwarded call does not go through a faulted channel.
                result.Append(vbTab & vbTab & vbTab & "If m_Svc.InnerChannel.State = CommunicationState.Faulted Then" & vbNewLine)
                result.Append(vbTab & vbTab & vbTab & vbTab & "CreateServiceClient()" & vbNewLine)
                result.Append(vbTab & vbTab & vbTab & "End If" & vbNewLine)
                result.Append(vbTab & vbTab & vbTab & vbTab)
                If SystemLine.Contains("Function") Then
                    result.Append("Return ")
                End If
                result.Append("m_Svc." & FunctionName & "(")
                For Each p As Parameter In Parameters
                    result.Append(p.Name)
                    If p.IsOfTypeIList Then result.Append(".ToList()")
                    ' tCurrentParameter counts from 1, so ", " is written after every argument
                    ' except the last.
                    If tCurrentParameter < Parameters.Count Then
                        result.Append(", ")
                    End If
                    tCurrentParameter += 1
                Next
                result.Append(")")
                If isList Then
                    result.Append(".ToList()")
                End If
                result.Append(vbNewLine)
                If IsFunction Then
                    result.Append(vbTab & vbTab & "End Function")
                Else
                    result.Append(vbTab & vbTab & "End Sub")
                End If
                result.Append(vbNewLine)
                Found = False
            Else
                Found = SystemLine.Trim.StartsWith("<OperationContract")
            End If
            SystemLine = sr.ReadLine
        Loop
        End Using
        Return result.ToString
    End Function

End Module
