''' <summary>
''' Provides compression and decompression to byte arrays, data streams, and files.
''' </summary>
Public NotInheritable Class Compression

#Region " Private Members "

    ''' <summary>
    ''' Used to chunk the bytes during the decompression process.
    ''' </summary>
    Private Const c_ByteReadSize As Integer = 100

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Prevents instantiation of the class.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

#Region " Public Shared Methods "

#Region " Compress "

    ''' <summary>
    ''' Compresses data.
    ''' </summary>
    ''' <param name="Data">The data to compress.</param>
    ''' <returns>The compressed stream.</returns>
    ''' <remarks>The position of the returned stream is set to 0.</remarks>
    Public Shared Function Compress(ByVal Data As String) As IO.Stream

        'Check Arguments
        If String.IsNullOrEmpty(Data) Then Throw New ArgumentException("Data cannot be Nothing or empty.", "Data")

        'Call other overload
        Return Compress(Encoding.GetBytes(Data))

    End Function

    ''' <summary>
    ''' Compresses the data in a stream.
    ''' </summary>
    ''' <param name="Data">The stream to compress.</param>
    ''' <returns>The compressed stream.</returns>
    ''' <remarks>The position of the returned stream is set to 0.</remarks>
    Public Shared Function Compress(ByVal Data As IO.Stream) As IO.Stream

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")

        'Create byte array
        Dim ByteArray(CInt(Data.Length) - 1) As Byte
        Data.Position = 0
        Dim Offset As Integer = 0
        Do While Offset < ByteArray.Length
            Dim BytesRead As Integer = Data.Read(ByteArray, Offset, ByteArray.Length - Offset)
            If BytesRead <= 0 Then Exit Do
            Offset += BytesRead
        Loop

        'Call other overload
        Return Compress(ByteArray)

    End Function

    ''' <summary>
    ''' Compresses the data in a byte array.
    ''' </summary>
    ''' <param name="Data">The data to compress.</param>
    ''' <returns>The compressed stream.</returns>
    ''' <remarks>The position of the returned stream is set to 0.</remarks>
    Public Shared Function Compress(ByVal Data As Byte()) As IO.Stream

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")

        'Create objects
        Dim ms As New IO.MemoryStream

        'Call other overload
        Compress(Data, ms)

        'Set position of stream
        ms.Position = 0

        'Return stream
        Return ms

    End Function

    ''' <summary>
    ''' Compresses data and writes it to a stream.
    ''' </summary>
    ''' <param name="Data">The data to compress.</param>
    ''' <param name="Destination">The stream where the compressed data will be written.</param>
    Public Shared Sub Compress(ByVal Data As String, ByVal Destination As IO.Stream)

        'Check Arguments
        If String.IsNullOrEmpty(Data) Then Throw New ArgumentException("Data cannot be Nothing or empty.", "Data")
        If Destination Is Nothing Then Throw New ArgumentNullException("Data", "Destination cannot be Nothing.")
        If Not (Destination.CanWrite) Then Throw New ArgumentException("Destination does not allow writing.", "Data")

        'Call other overload
        Compress(Encoding.GetBytes(Data), Destination)

    End Sub

    ''' <summary>
    ''' Compresses data in a stream and writes it to another stream.
    ''' </summary>
    ''' <param name="Data">The data stream to compress.</param>
    ''' <param name="Destination">The stream where the compressed data will be written.</param>
    Public Shared Sub Compress(ByVal Data As IO.Stream, ByVal Destination As IO.Stream)

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")
        If Destination Is Nothing Then Throw New ArgumentNullException("Destination", "Destination cannot be Nothing.")
        If Not (Destination.CanWrite) Then Throw New ArgumentException("Destination does not allow writing.", "Destination")

        'Create data objects
        Data.Position = 0
        Dim ByteArray(CInt(Data.Length) - 1) As Byte
        Dim Offset As Integer = 0
        Do While Offset < ByteArray.Length
            Dim BytesRead As Integer = Data.Read(ByteArray, Offset, ByteArray.Length - Offset)
            If BytesRead <= 0 Then Exit Do
            Offset += BytesRead
        Loop

        'Call other overload
        Compress(ByteArray, Destination)

    End Sub

    ''' <summary>
    ''' Compresses data in a byte array and writes it to a stream.
    ''' </summary>
    ''' <param name="Data">The byte array to compress.</param>
    ''' <param name="Destination">The stream where the compressed data will be written.</param>
    Public Shared Sub Compress(ByVal Data As Byte(), ByVal Destination As IO.Stream)

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Destination Is Nothing Then Throw New ArgumentNullException("Destination", "Destination cannot be Nothing.")
        If Not (Destination.CanWrite) Then Throw New ArgumentException("Destination does not allow writing.", "Destination")

        'Create objects
        Dim ds As New IO.Compression.DeflateStream(Destination, IO.Compression.CompressionMode.Compress, True)
        ds.Write(Data, 0, Data.Length)
        ds.Close()
        ds = Nothing

    End Sub

    ''' <summary>
    ''' Compresses data and writes it to a file.
    ''' </summary>
    ''' <param name="Data">The data to compress.</param>
    ''' <param name="FilePath">The path to the file where the compressed data will be written.</param>
    ''' <remarks>If the file previously existed, it will be truncated.</remarks>
    Public Shared Sub CompressToFile(ByVal Data As String, ByVal FilePath As String)

        'Check Arguments
        If String.IsNullOrEmpty(Data) Then Throw New ArgumentException("Data cannot be Nothing or empty.", "Data")
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.", "FilePath")
        If Not (IO.Directory.Exists(IO.Path.GetDirectoryName(FilePath))) Then Throw New ArgumentException("The directory in FilePath does not exist.", "FilePath")

        'Create objects
        Dim fs As IO.FileStream = New IO.FileStream(FilePath, IO.FileMode.Create)
        Try

            'Call other overload
            Compress(Data, fs)

        Finally

            'Close stream
            fs.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Compresses data in a stream and writes it to a file.
    ''' </summary>
    ''' <param name="Data">The stream containing the data to compress.</param>
    ''' <param name="FilePath">The path to the file where the compressed data will be written.</param>
    ''' <remarks>If the file previously existed, it will be truncated.</remarks>
    Public Shared Sub CompressToFile(ByVal Data As IO.Stream, ByVal FilePath As String)

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.", "FilePath")
        If Not (IO.Directory.Exists(IO.Path.GetDirectoryName(FilePath))) Then Throw New ArgumentException("The directory in FilePath does not exist.", "FilePath")

        'Create objects
        Dim fs As IO.FileStream = New IO.FileStream(FilePath, IO.FileMode.Create)
        Try

            'Call other overload
            Compress(Data, fs)

        Finally

            'Close stream
            fs.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Compresses data in a byte array and writes it to a file.
    ''' </summary>
    ''' <param name="Data">The byte array containing the data to compress.</param>
    ''' <param name="FilePath">The path to the file where the compressed data will be written.</param>
    ''' <remarks>If the file previously existed, it will be truncated.</remarks>
    Public Shared Sub CompressToFile(ByVal Data As Byte(), ByVal FilePath As String)

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.", "FilePath")
        If Not (IO.Directory.Exists(IO.Path.GetDirectoryName(FilePath))) Then Throw New ArgumentException("The directory in FilePath does not exist.", "FilePath")

        'Create objects
        Dim fs As IO.FileStream = New IO.FileStream(FilePath, IO.FileMode.Create)
        Try

            'Call other overload
            Compress(Data, fs)

        Finally

            'Close stream
            fs.Close()

        End Try

    End Sub

#End Region

#Region " Decompress "

    ''' <summary>
    ''' Decompressed compressed data to a new string.
    ''' </summary>
    ''' <param name="Data">The stream containing the compressed data.</param>
    ''' <returns>A string containing the decompressed data.</returns>
    Public Shared Function DecompressToString(ByVal Data As IO.Stream) As String

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")

        'Call other overload to get human readable data
        Return Encoding.GetString(DecompressToByteArray(Data))

    End Function

    ''' <summary>
    ''' Decompresses compressed data to a new stream in a byte array.
    ''' </summary>
    ''' <param name="Data">The stream containing the compressed data.</param>
    ''' <returns>A byte array containing the uncompressed data.</returns>
    Public Shared Function DecompressToByteArray(ByVal Data As IO.Stream) As Byte()

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")

        'Create data objects
        Data.Position = 0
        Dim DataList As New List(Of Byte)
        Dim ByteArray(c_ByteReadSize - 1) As Byte

        'Populate data byte array
        Dim ds As New System.IO.Compression.DeflateStream(Data, System.IO.Compression.CompressionMode.Decompress, True)
        Dim BytesRead As Integer = ds.Read(ByteArray, 0, c_ByteReadSize)
        Do Until BytesRead <= 0
            For i As Integer = 0 To BytesRead - 1
                DataList.Add(ByteArray(i))
            Next

            'Try to read more data
            BytesRead = ds.Read(ByteArray, 0, c_ByteReadSize)
        Loop
        ds.Close()

        'Return the list as an array
        Return DataList.ToArray

    End Function

    ''' <summary>
    ''' Decompresses compressed data to a new stream.
    ''' </summary>
    ''' <param name="Data">The stream containing the compressed data.</param>
    ''' <returns>A new stream containing the decompressed data.</returns>
    ''' <remarks>The position of the returned stream is set to 0</remarks>
    Public Shared Function DecompressToStream(ByVal Data As IO.Stream) As IO.Stream

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")

        'Return Memory Stream
        Return New IO.MemoryStream(DecompressToByteArray(Data))

    End Function

    ''' <summary>
    ''' Decompresses compressed data into a pre-existing stream.
    ''' </summary>
    ''' <param name="Data">The stream containing the compressed data.</param>
    ''' <param name="Destination">The stream to write the decompressed data to.</param>
    Public Shared Sub Decompress(ByVal Data As IO.Stream, ByVal Destination As IO.Stream)

        'Check Arguments
        If Data Is Nothing Then Throw New ArgumentNullException("Data", "Data cannot be Nothing.")
        If Data.Length = 0 Then Throw New ArgumentException("Data cannot be empty.", "Data")
        If Not (Data.CanRead) Then Throw New ArgumentException("Data does not allow reading.", "Data")
        If Destination Is Nothing Then Throw New ArgumentNullException("Destination", "Destination cannot be Nothing.")
        If Not (Destination.CanWrite) Then Throw New ArgumentException("Destination does not allow writing.", "Destination")

        'Create objects
        Data.Position = 0
        Dim ByteArray(c_ByteReadSize - 1) As Byte

        'Create decompression stream
        Dim ds As New IO.Compression.DeflateStream(Data, IO.Compression.CompressionMode.Decompress, True)

        Try

            'Read some bytes
            Dim BytesRead As Integer = ds.Read(ByteArray, 0, c_ByteReadSize)

            'Write bytes
            Do Until BytesRead <= 0
                'Write to the other stream
                Destination.Write(ByteArray, 0, BytesRead)

                'Read some more bytes
                BytesRead = ds.Read(ByteArray, 0, c_ByteReadSize)
            Loop

        Finally

            'Shut down the deflate stream.
            ds.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Decompresses compressed file data to a new stream.
    ''' </summary>
    ''' <param name="FilePath">The path to the file containing the compressed data.</param>
    ''' <returns>A stream containing the decompressed data.</returns>
    ''' <remarks>The position of the returned stream is set to 0.</remarks>
    Public Shared Function DecompressFile(ByVal FilePath As String) As IO.Stream

        'Check Arguments
        If String.IsNullOrEmpty(FilePath) Then Throw New ArgumentException("FilePath cannot be Nothing or empty.")
        If Not (IO.File.Exists(FilePath)) Then Throw New IO.FileNotFoundException("The file specified in FilePath does not exist.", FilePath)

        'Create objects
        Dim fs As New IO.FileStream(FilePath, IO.FileMode.Open, IO.FileAccess.Read)
        Try

            'Call other overload
            Return DecompressToStream(fs)

        Finally

            'Close stream
            fs.Close()

        End Try
    End Function

#End Region

#End Region

End Class
