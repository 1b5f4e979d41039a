Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text

Namespace Serialization

    ''' <summary>
    ''' Binary provides functionality for the serialization and deserialization of objects using the .NET binary serialization mechanism.
    ''' </summary>
    Public NotInheritable Class Binary

#Region " Constructors "

        ''' <summary>
        ''' Instantiates a new instance of the Binary class.
        ''' </summary>
        Private Sub New()

        End Sub

#End Region

#Region " Public Shared Members "

        Public Shared Function SerializeToStream(ByVal Value As Object) As Stream

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")

            ' Instantiate a binary serializer and an empty in-memory stream for serialization.
            Dim _BinaryFormatter As New BinaryFormatter
            Dim _MemoryStream As New MemoryStream

            ' Populate the in-memory stream with the serialized version of Value.
            _BinaryFormatter.Serialize(_MemoryStream, Value)

            ' Reset the position of the stream to zero prior to returning.
            _MemoryStream.Position = 0

            Return _MemoryStream

        End Function

        ''' <summary>
        ''' Serializes the specified value into a byte array.
        ''' </summary>
        Public Shared Function SerializeToByteArray(ByVal Value As Object) As Byte()

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")

            ' Serialize Value into a memory stream.
            Dim _MemoryStream As MemoryStream = DirectCast(SerializeToStream(Value), MemoryStream)

            ' Instantiate a byte array to contain the serialized value using the length of _MemoryStream.
            Dim _ByteArray(CType((_MemoryStream.Length), Integer) - 1) As Byte

            ' Read the stream into the byte array.
            _MemoryStream.Read(_ByteArray, 0, _MemoryStream.Length)

            Return _ByteArray

        End Function

        ''' <summary>
        ''' Serializes the specified value to the file path specified using the .NET binary serialization mechanism.
        ''' </summary>
        Public Shared Sub SerializeToFile(ByVal Value As Object, ByVal FilePath As String)

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
            If Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Throw New ArgumentException("The directory specified in FilePath does not exist.")

            Dim _FileStream As New FileStream(FilePath, FileMode.Create)
            Dim _BinaryFormatter As New BinaryFormatter

            Try
                _BinaryFormatter.Serialize(_FileStream, Value)
            Finally
                _FileStream.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Deserializes the specified binary data into an object using the .NET binary serialization mechanism.
        ''' </summary>
        Public Shared Function Deserialize(ByVal BinaryData As Stream) As Object

            ' Validate arguments.
            If IsNothing(BinaryData) Then Throw New ArgumentException("BinaryData cannot be Nothing.")

            Dim _BinaryFormatter As New BinaryFormatter
            Return _BinaryFormatter.Deserialize(BinaryData)

        End Function

        ''' <summary>
        ''' Deserializes the specified binary data into an object using the .NET binary serialization mechanism.
        ''' </summary>
        Public Shared Function Deserialize(ByVal BinaryData As Byte()) As Object

            ' Validate arguments.
            If IsNothing(BinaryData) Then Throw New ArgumentException("BinaryData cannot be Nothing.")

            Dim _MemoryStream As New MemoryStream(BinaryData)

            Try
                Return Deserialize(_MemoryStream)
            Finally
                _MemoryStream.Close()
            End Try

        End Function

        Public Shared Function DeserializeFile(ByVal FilePath As String) As Object

            ' Validate arguments.
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
            If Not IO.File.Exists(FilePath) Then Throw New ArgumentException("The file specified in FilePath does not exist.")

            ' Deserialize the file.
            Dim _FileStream As New FileStream(FilePath, FileMode.Open)

            Try
                Return Deserialize(_FileStream)
            Finally
                _FileStream.Close()
            End Try

        End Function

#End Region

    End Class

    ''' <summary>
    ''' Xml provides functionality for the serialization and deserialization of objects using the .NET Xml serialization mechanism.
    ''' </summary>
    Public NotInheritable Class Xml

#Region " Constructors "

        ''' <summary>
        ''' Instantiates a new instance of the Xml class.
        ''' </summary>
        Private Sub New()

        End Sub

#End Region

#Region " Public Shared Methods "

        ''' <summary>
        ''' Serializes the specified value into a System.IO.Stream.
        ''' </summary>
        Public Shared Function SerializeToStream(ByVal Value As Object) As Stream

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")

            ' Instantiate an Xml serializer and an empty in-memory stream for serialization.
            Dim _Serializer As New XmlSerializer(Value.GetType)
            Dim _MemoryStream As New MemoryStream

            ' Populate the in-memory stream with the serialized version of Value.
            _Serializer.Serialize(_MemoryStream, Value)

            ' Reset the position of the stream to zero prior to returning.
            _MemoryStream.Position = 0

            Return _MemoryStream

        End Function

        ''' <summary>
        ''' Serializes the specified value into a string.
        ''' </summary>
        Public Shared Function SerializeToString(ByVal Value As Object) As String

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")

            ' Serialize Value into a memory stream, then read the contents of the stream
            ' into a string and return the result.
            Dim _StreamReader As New StreamReader(SerializeToStream(Value))
            Dim _StringData As String = _StreamReader.ReadToEnd()

            _StreamReader.Close()
            Return _StringData

        End Function

        ''' <summary>
        ''' Serializes the specified value into an XmlDocument.
        ''' </summary>
        Public Shared Function SerializeToXmlDocument(ByVal Value As Object) As XmlDocument

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")

            ' Instantiate an XmlDocument to contain the serialized Value.
            Dim _XmlDocument As New XmlDocument

            ' Load the XmlDocument with the serialized version of Value.
            _XmlDocument.Load(SerializeToStream(Value))

            Return _XmlDocument

        End Function

        ''' <summary>
        ''' Serializes the specified value to the file path specified using the .NET Xml serialization mechanism.
        ''' </summary>
        Public Shared Sub SerializeToFile(ByVal Value As Object, ByVal FilePath As String)

            ' Validate arguments.
            If Value Is Nothing Then Throw New ArgumentException("Value cannot be Nothing.")
            If Not Value.GetType.IsSerializable = True Then Throw New ArgumentException("Value is not serializable.")
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
            If Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Throw New ArgumentException("The directory specified in FilePath does not exist.")

            SerializeToXmlDocument(Value).Save(FilePath)

        End Sub

        ''' <summary>
        ''' Deserializes the specified Xml data into the specified type using the .NET Xml serialization mechanism.
        ''' </summary>
        Public Shared Function Deserialize(ByVal XmlData As Stream, ByVal DeserializedType As Type) As Object

            ' Validate arguments.
            If IsNothing(XmlData) Then Throw New ArgumentException("XmlData cannot be Nothing.")
            If IsNothing(DeserializedType) Then Throw New ArgumentException("DeserializedType cannot be Nothing.")

            ' Reset the stream pointer to the beginning of the stream.
            XmlData.Position = 0

            Dim _Serializer As New XmlSerializer(DeserializedType)

            Return _Serializer.Deserialize(XmlData)

        End Function

        ''' <summary>
        ''' Deserializes the specified Xml data into the specified type using the .NET Xml serialization mechanism.
        ''' </summary>
        Public Shared Function Deserialize(ByVal XmlData As String, ByVal DeserializedType As Type) As Object

            ' Validate arguments.
            If String.IsNullOrEmpty(XmlData) Then Throw New ArgumentException("XmlData cannot be Nothing or empty.")
            If IsNothing(DeserializedType) Then Throw New ArgumentException("DeserializedType cannot be Nothing.")

            Dim _MemoryStream As New MemoryStream(Encoding.GetBytes(XmlData))
            Dim _DeserializedValue = Deserialize(_MemoryStream, DeserializedType)

            _MemoryStream.Close()
            Return _DeserializedValue

        End Function

        ''' <summary>
        ''' Deserializes the specified Xml data into the specified type using the .NET Xml serialization mechanism.
        ''' </summary>
        Public Shared Function Deserialize(ByVal XmlData As XmlDocument, ByVal DeserializedType As Type) As Object

            ' Validate arguments.
            If IsNothing(XmlData) Then Throw New ArgumentException("XmlData cannot be Nothing.")
            If IsNothing(DeserializedType) Then Throw New ArgumentException("DeserializedType cannot be Nothing.")

            ' Convert the XmlData XmlDocument into a serialization stream.
            Dim _MemoryStream As New MemoryStream
            XmlData.Save(_MemoryStream)

            Dim _DeserializedValue = Deserialize(_MemoryStream, DeserializedType)

            _MemoryStream.Close()
            Return _DeserializedValue

        End Function

        ''' <summary>
        ''' Deserializes the specified Xml data into the specified type using the .NET Xml serialization mechanism.
        ''' </summary>
        Public Shared Function DeserializeFile(ByVal FilePath As String, ByVal DeserializedType As Type) As Object

            ' Validate arguments.
            If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
            If Not IO.File.Exists(FilePath) Then Throw New ArgumentException("The file specified in FilePath does not exist.")
            If IsNothing(DeserializedType) Then Throw New ArgumentException("DeserializedType cannot be Nothing.")

            Dim _FileStream As New FileStream(FilePath, FileMode.Open)
            Dim _DeserializedValue As Object

            Try
                _DeserializedValue = Deserialize(_FileStream, DeserializedType)
            Finally
                _FileStream.Close()
            End Try

            Return _DeserializedValue

        End Function

#End Region

    End Class

End Namespace
