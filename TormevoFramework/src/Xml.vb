Imports System.IO
Imports System.Xml
Imports System.Xml.Schema

Public NotInheritable Class Xml
    Private Shared m_XsdValidateError As XmlSchemaException
    Private Sub New()
    End Sub

    Public Shared Function SaveFile(ByVal FilePath As String, _
        ByVal Content As String) As XmlDocument
        'verify input
        If String.IsNullOrEmpty(FilePath) Then
            Throw New ArgumentException("FilePath cannot be Nothing or empty.")
        End If
        If String.IsNullOrEmpty(Content) Then
            Throw New ArgumentException("Content cannot be Nothing or empty.")
        End If
        If Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then
            Throw New DirectoryNotFoundException("The directory specified in FilePath does not exist.")
        End If

        Dim d As New XmlDocument
        d.LoadXml(Content)
        d.Save(FilePath)
        Return d
    End Function

    Public Shared Sub Validate(ByVal XmlFilePath As String, _
        ByVal XsdFilePath As String)
        'verify input
        If String.IsNullOrEmpty(XmlFilePath) Then
            Throw New ArgumentException("XmlFilePath must be provided.")
        End If
        If String.IsNullOrEmpty(XsdFilePath) Then
            Throw New ArgumentException("XsdFilePath must be provided.")
        End If

        'reset validate error
        m_XsdValidateError = Nothing

        'perform actual validation
        Dim schema As New XmlSchemaSet
        schema.Add("", XsdFilePath)

        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schema
        AddHandler settings.ValidationEventHandler, AddressOf XsdValidationCallBack

        Dim reader As XmlReader = XmlReader.Create(XmlFilePath, settings)
        Try
            Do While reader.Read()
                'read to the end
            Loop
        Finally
            reader.Close()
        End Try

        'if any error was thrown inside the validation call back event
        'this throw is being invoked
        If Not m_XsdValidateError Is Nothing Then
            Throw m_XsdValidateError
        End If
    End Sub

    Public Shared Sub Validate(ByVal XmlStream As Stream, _
        ByVal XsdFilePath As String)
        'verify input
        If XmlStream Is Nothing Then
            Throw New ArgumentException("XmlStream must be provided.")
        End If
        If String.IsNullOrEmpty(XsdFilePath) Then
            Throw New ArgumentException("XsdFilePath must be provided.")
        End If

        'reset validate error
        m_XsdValidateError = Nothing

        'perform actual validation
        Dim schema As New XmlSchemaSet
        schema.Add("", XsdFilePath)

        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schema
        AddHandler settings.ValidationEventHandler, AddressOf XsdValidationCallBack

        Dim reader As XmlReader = XmlReader.Create(XmlStream, settings)
        Try
            Do While reader.Read()
                'read to the end
            Loop
        Finally
            reader.Close()
        End Try

        'if any error was thrown inside the validation call back event
        'this throw is being invoked
        If Not m_XsdValidateError Is Nothing Then
            Throw m_XsdValidateError
        End If
    End Sub

    Public Shared Sub Validate(ByVal XmlStream As Stream, _
        ByVal XsdStream As Stream)
        'verify input
        If XmlStream Is Nothing Then
            Throw New ArgumentException("XmlStream must be provided.")
        End If
        If XsdStream Is Nothing Then
            Throw New ArgumentException("XsdStream must be provided.")
        End If

        'reset validate error
        m_XsdValidateError = Nothing

        'perform actual validation
        Dim schema As New XmlSchemaSet
        Dim readerXsdStream As XmlReader = XmlReader.Create(XsdStream)
        schema.Add("", readerXsdStream)

        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schema
        AddHandler settings.ValidationEventHandler, AddressOf XsdValidationCallBack

        Dim reader As XmlReader = XmlReader.Create(XmlStream, settings)
        Try
            Do While reader.Read()
                'read to the end
            Loop
        Finally
            reader.Close()
        End Try

        'if any error was thrown inside the validation call back event
        'this throw is being invoked
        If Not m_XsdValidateError Is Nothing Then
            Throw m_XsdValidateError
        End If
    End Sub

    Public Shared Sub Validate(ByVal XmlContent As XmlDocument, _
        ByVal XsdStream As Stream)
        'verify input
        If XmlContent Is Nothing Then
            Throw New ArgumentException("XmlContent must be provided.")
        End If
        If XsdStream Is Nothing Then
            Throw New ArgumentException("XsdStream must be provided.")
        End If

        'reset validate error
        m_XsdValidateError = Nothing

        'perform actual validation
        Dim schema As New XmlSchemaSet
        Dim readerXsdStream As XmlReader = XmlReader.Create(XsdStream)
        schema.Add("", readerXsdStream)

        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schema
        AddHandler settings.ValidationEventHandler, AddressOf XsdValidationCallBack

        Dim s As New StringReader(XmlContent.OuterXml)
        Dim reader As XmlReader = XmlReader.Create(s, settings)
        Try
            Do While reader.Read()
                'read to the end
            Loop
        Finally
            reader.Close()
        End Try

        'if any error was thrown inside the validation call back event
        'this throw is being invoked
        If Not m_XsdValidateError Is Nothing Then
            Throw m_XsdValidateError
        End If
    End Sub

    Public Shared Sub Validate(ByVal XmlContent As XmlDocument, _
        ByVal XsdFilePath As String)
        'verify input
        If XmlContent Is Nothing Then
            Throw New ArgumentException("XmlContent must be provided.")
        End If
        If String.IsNullOrEmpty(XsdFilePath) Then
            Throw New ArgumentException("XsdFilePath must be provided.")
        End If

        'reset validate error
        m_XsdValidateError = Nothing

        'perform actual validation
        Dim schema As New XmlSchemaSet
        schema.Add("", XsdFilePath)

        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schema
        AddHandler settings.ValidationEventHandler, AddressOf XsdValidationCallBack

        Dim s As New StringReader(XmlContent.OuterXml)
        Dim reader As XmlReader = XmlReader.Create(s, settings)
        Try
            Do While reader.Read()
                'read to the end
            Loop
        Finally
            reader.Close()
        End Try

        'if any error was thrown inside the validation call back event
        'this throw is being invoked
        If Not m_XsdValidateError Is Nothing Then
            Throw m_XsdValidateError
        End If
    End Sub

    Private Shared Sub XsdValidationCallBack(ByVal sender As Object, _
        ByVal e As ValidationEventArgs)
        m_XsdValidateError = e.Exception
    End Sub

    Public Shared Function XmlDOM(ByVal input As String) As XmlDocument
        If String.IsNullOrEmpty(input) Then
            Throw New ArgumentException("Xml Input must be provided.")
        End If
        Try
            Dim d As New XmlDocument
            d.LoadXml(input)
            Return d
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
