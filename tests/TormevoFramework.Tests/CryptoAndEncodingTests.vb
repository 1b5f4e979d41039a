Imports Tormevo.Framework.Encryption
Imports Tormevo.Framework.Exceptions

Public Class CryptoAndEncodingTests

    <Fact>
    Public Sub Hashes_MatchTheSystemAlgorithms()
        Dim bytes = System.Text.Encoding.UTF8.GetBytes("patient-42")
        Using md = System.Security.Cryptography.MD5.Create(), sha = System.Security.Cryptography.SHA512.Create()
            ' MD5.Encrypt is expected to return the raw hash bytes read as UTF-8 text, not hex,
            ' whereas SHA512.Encrypt returns Base64.
            Assert.Equal(System.Text.Encoding.UTF8.GetString(md.ComputeHash(bytes)), Encryption.MD5.Encrypt("patient-42"))
            Assert.Equal(Convert.ToBase64String(sha.ComputeHash(bytes)), Encryption.SHA512.Encrypt("patient-42"))
        End Using
        ' An empty input is rejected with ArgumentException instead of being hashed.
        Assert.Throws(Of ArgumentException)(Function() Encryption.SHA512.Encrypt(""))
    End Sub

    <Fact>
    Public Sub Rijndael_RoundTrips_AndWrongKeyFails()
        ' The text is longer than 16 bytes, so encryption has to cover more than one cipher block.
        Dim secret = "Password=s3cr3t; longer than one block of sixteen bytes"
        Dim encrypted = Rijndael.Encrypt(secret, "clinic-key")
        Assert.NotEqual(secret, encrypted)
        Assert.Equal(secret, Rijndael.Decrypt(encrypted, "clinic-key"))
        ' A wrong key must surface as the framework's DecryptionException, not a bare
        ' cryptographic exception.
        Assert.Throws(Of DecryptionException)(Function() Rijndael.Decrypt(encrypted, "another-key"))
    End Sub

    <Fact>
    Public Sub Rijndael_RoundTripsAccentedText()
        ' Accented characters check that the text encoding round-trips through encryption.
        Dim secret = "Zoë Müller, café"
        Assert.Equal(secret, Rijndael.Decrypt(Rijndael.Encrypt(secret, "clinic-key"), "clinic-key"))
    End Sub

    <Fact>
    Public Sub TripleDES_RoundTrips_AndWrongKeyFails()
        ' The key comes from PasswordDeriveBytes.CryptDeriveKey, a Windows CryptoAPI call that Mono does not have.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            ' On Mono, Encrypt is expected to throw NotSupportedException, and the test stops
            ' there.
            Assert.Throws(Of NotSupportedException)(Function() TripleDES.Encrypt("x", "k"))
            Return
        End If
        Dim secret = "Ünïcode text, 123"
        Dim encrypted = TripleDES.Encrypt(secret, "clinic-key")
        Assert.Equal(secret, TripleDES.Decrypt(encrypted, "clinic-key"))
        ' The byte-array overloads must round-trip values above 127, such as 250, unchanged.
        Assert.Equal(New Byte() {1, 2, 3, 250}, TripleDES.DecryptToByteArray(TripleDES.EncryptByteArray(New Byte() {1, 2, 3, 250}, "k"), "k"))
        Assert.Throws(Of DecryptionException)(Function() TripleDES.Decrypt(encrypted, "another-key"))
    End Sub

    <Fact>
    Public Sub QueryStringTokens_RoundTrip()
        Dim token = CommonUtility.GetEncryptedQueryString("2024-01-01,hash,user", "transfer")
        ' The token must contain no "+", since a plus in a query string can be read as a space.
        Assert.DoesNotContain("+", token)
        Assert.Equal("2024-01-01,hash,user", CommonUtility.GetDecryptedQueryString(token, "transfer"))
        ' The count of DefaultTimeValues is pinned at 96.
        Assert.Equal(96, CommonUtility.DefaultTimeValues.Count)
    End Sub

    <Fact>
    Public Sub Compression_RoundTripsStringsAndBytes()
        ' Two hundred copies of a 21-character phrase give 4200 highly repetitive characters, so
        ' the compressed form must be shorter.
        Dim text = String.Concat(Enumerable.Repeat("Immunization record; ", 200))
        Dim packed = Compression.Compress(text)
        Assert.True(packed.Length < text.Length)
        Assert.Equal(text, Compression.DecompressToString(packed))
        ' 5000 bytes cycle through 0 to 6; the stream overload writes the decompressed bytes into
        ' target.
        Dim bytes = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 7)).ToArray()
        Using target As New IO.MemoryStream()
            Compression.Decompress(Compression.Compress(bytes), target)
            Assert.Equal(bytes, target.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Base36AndBarcodes()
        Dim encoder As New Base36NumericEncoder()
        ' 1295 = 35×36 + 35, so in base 36 with digits 0–9 then A–Z it encodes as "ZZ". Decoding
        ' "00zz" shows that leading zeros are ignored and lowercase is accepted.
        Assert.Equal("ZZ", encoder.Encode(1295))
        Assert.Equal(1295L, encoder.Decode("00zz"))
        Assert.Equal(123456789L, encoder.Decode(encoder.Encode(123456789)))
        Dim barcodes As New BarcodeGenerator(encoder)
        ' The prefix "WC" plus "ZZ" is padded with '0' between them to a total length of 6, which
        ' gives "WC00ZZ".
        Assert.Equal("WC00ZZ", barcodes.GenerateAlphanumericBarcode(1295, "WC", 6, "0"c))
        ' Zero is out of range. Integer.MaxValue needs 6 base-36 digits because 36^6 exceeds it,
        ' so with the prefix it takes 8 characters and cannot fit a length of 4.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() barcodes.GenerateAlphanumericBarcode(0, "WC", 6, "0"c))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() barcodes.GenerateAlphanumericBarcode(Integer.MaxValue, "WC", 4, "0"c))
    End Sub

    <Fact>
    Public Sub EncodingHelpers()
        Assert.Equal("120-30", Tormevo.Framework.Encoding.ConvertEbcdicToAscii("AB}L{"))
        Dim raw = "a < b & ""c"" 'd' &lt;"
        ' All five XML special characters are escaped, and an existing "&lt;" is escaped again to
        ' "&amp;lt;"; XMLDecode then undoes exactly that one level.
        Assert.Equal("a &lt; b &amp; &quot;c&quot; &apos;d&apos; &amp;lt;", Tormevo.Framework.Encoding.XMLEncode(raw))
        Assert.Equal(raw, Tormevo.Framework.Encoding.XMLDecode(Tormevo.Framework.Encoding.XMLEncode(raw)))
        Dim bytes = Tormevo.Framework.Encoding.GetBytes("héllo", Tormevo.Framework.Encoding.EncodingType.Unicode)
        ' The Unicode type uses two bytes per character with no preamble, so the five characters
        ' of "héllo" give 10 bytes.
        Assert.Equal(10, bytes.Length)
        Assert.Equal("héllo", Tormevo.Framework.Encoding.GetString(New IO.MemoryStream(bytes), Tormevo.Framework.Encoding.EncodingType.Unicode))
    End Sub

End Class
