Imports System.Security.Cryptography
Imports System.Text
Imports K4os.Compression.LZ4
Imports ValteRix
Imports ValteRix.Cryptography
Imports ValteRix.Decoders.Twitter
Imports ValteRix.Encoders
Imports Xunit
Imports LZ4Decoder = App.Utilities.Compression.LZ4

Public Class CodecTests
    <Fact>
    Public Sub Base32MatchesRfc4648AndRoundTrips()
        ' Expected encodings of the prefixes of "foobar". Every 5 bytes become 8 characters, so 1
        ' byte (8 bits) needs 2 characters and 6 '=' of padding.
        Dim expected As String() = {"MY======", "MZXQ====", "MZXW6===", "MZXW6YQ=", "MZXW6YTB", "MZXW6YTBOI======"}
        For length As Integer = 1 To 6
            Dim data As Byte() = Encoding.ASCII.GetBytes("foobar".Substring(0, length))
            Assert.Equal(expected(length - 1), Base32.Encode(data))
            Assert.Equal(data, Base32.Decode(expected(length - 1)))
        Next
        ' 0xFF and 0x00 check that all-ones and all-zero bits survive the round trip.
        Assert.Equal(New Byte() {&HFF, 0, &HA5}, Base32.Decode(Base32.Encode(New Byte() {&HFF, 0, &HA5})))
        ' '1' is outside the Base32 alphabet (A–Z, 2–7), so Decode must throw.
        Assert.Throws(Of ArgumentException)(Function() Base32.Decode("MZXW1==="))
    End Sub

    <Fact>
    Public Sub Ascii85EncodesWithMarksZerosAndLineBreaks()
        Dim codec As New Ascii85()
        ' Output is framed by <~ and ~>, and four bytes become five characters.
        Assert.Equal("<~9jqo^~>", codec.Encode(Encoding.ASCII.GetBytes("Man ")))
        ' Four zero bytes use the single 'z' shorthand instead of "!!!!!".
        Assert.Equal("<~z~>", codec.Encode(New Byte(3) {}))
        Assert.Equal("Hello, World!", codec.Decode(codec.Encode(Encoding.ASCII.GetBytes("Hello, World!"))))
        ' Decode returns a String, so the zero bytes come back as four NUL characters.
        Assert.Equal(New String(ChrW(0), 4), codec.Decode("<~z~>"))

        ' 45 characters × 6 = 270 bytes, which encode to 338 characters (67 full groups × 5 plus 3
        ' for the last 2 bytes). That is five lines at 75 characters, whether or not the markers
        ' count.
        Dim text As String = String.Concat(Enumerable.Repeat("The quick brown fox jumps over the lazy dog. ", 6))
        Dim encoded As String = codec.Encode(Encoding.ASCII.GetBytes(text))
        Dim lines As String() = encoded.Split(ControlChars.Lf)
        Assert.True(lines.Length > 4)
        ' The range starts at 1, so the output must not end with a line feed that would leave an
        ' empty last line.
        Assert.All(lines, Sub(line) Assert.InRange(line.Length, 1, 75))
        ' The first line is full, so breaks fall at exactly 75 characters.
        Assert.Equal(75, lines(0).Length)
        Assert.Equal(text, codec.Decode(encoded))
    End Sub

    <Fact>
    Public Sub Ascii85DecodeRejectsMalformedInput()
        Dim codec As New Ascii85()
        ' Input without the <~ ~> markers must be rejected.
        Assert.Throws(Of FormatException)(Function() codec.Decode("9jqo^"))
        ' 'z' may stand only for a whole group, not in the middle of one.
        Assert.Throws(Of FormatException)(Function() codec.Decode("<~9jzo^~>"))
        ' 'v' lies above 'u', the last character of the Ascii85 range.
        Assert.Throws(Of FormatException)(Function() codec.Decode("<~9jqv^~>"))
    End Sub

    <Fact>
    Public Sub RotEncodersShiftAndReverse()
        ' ROT13 leaves digits alone, while ROT18 also shifts digits by 5 (1→6, 2→7, 3→8).
        Assert.Equal("Uryyb, Jbeyq 123!", ROT13.Encode("Hello, World 123!"))
        Assert.Equal("Uryyb, Jbeyq 678!", ROT18.Encode("Hello, World 123!"))
        ' Each is its own inverse, because 13 is half of 26 and 5 is half of 10.
        Assert.Equal("AzMn 09", ROT13.Encode(ROT13.Encode("AzMn 09")))
        Assert.Equal("AzMn 09", ROT18.Encode(ROT18.Encode("AzMn 09")))
    End Sub

    <Fact>
    Public Sub SnowflakeSplitsIdIntoFields()
        ' The shifts lay out the fields: sequence in the low 12 bits, worker in bits 12–16, data
        ' center in bits 17–21, and the timestamp from bit 22 up. 86400000 ms is one day.
        Dim id As Long = (86400000L << 22) Or (5L << 17) Or (9L << 12) Or 300L
        Dim flake As New Snowflake(id)
        Assert.True(flake.IsValid)
        Assert.Equal(New DateTime(2010, 11, 5, 1, 42, 54, 657, DateTimeKind.Utc), flake.Timestamp)
        Assert.Equal(5, flake.DataCenterId)
        Assert.Equal(9, flake.WorkerId)
        Assert.Equal(300, flake.SequenceNumber)
    End Sub

    <Fact>
    Public Sub AesCryptoRoundTripsWithSamePassword()
        Dim salt As Byte() = Encoding.ASCII.GetBytes("salt1234")
        Dim plain As Byte() = Encoding.ASCII.GetBytes("A secret message spanning several AES blocks.")
        Dim cipher As Byte()
        Using aes As New AesCrypto("password", salt)
            cipher = aes.EncryptBytes(plain)
        End Using
        ' Only the leading plain.Length bytes are compared, whatever extra bytes the cipher output
        ' carries.
        Assert.NotEqual(plain, cipher.Take(plain.Length))
        Using aes As New AesCrypto("password", salt)
            Assert.Equal(plain, aes.DecryptBytes(cipher))
        End Using
        Using aes As New AesCrypto("other", salt)
            ' A different password must throw rather than return wrong plaintext.
            Assert.Throws(Of CryptographicException)(Function() aes.DecryptBytes(cipher))
        End Using
    End Sub

    <Fact>
    Public Sub TripleDesDecryptsFrameworkCiphertext()
        ' A 24-byte key (three DES keys) and an 8-byte IV, the 3DES block size.
        Dim key As Byte() = Enumerable.Range(1, 24).Select(Function(i) CByte(i * 7)).ToArray()
        Dim iv As Byte() = Enumerable.Range(1, 8).Select(Function(i) CByte(i * 3)).ToArray()
        ' 36 bytes, which EncryptCbc's default PKCS7 padding brings to 40, five blocks.
        Dim plain As Byte() = Encoding.ASCII.GetBytes("Triple DES in CBC mode, three blocks")
        Dim cipher As Byte()
        Using des As TripleDES = TripleDES.Create()
            des.Key = key
            ' EncryptCbc takes the IV argument rather than des.IV, so only Key needs setting.
            cipher = des.EncryptCbc(plain, iv)
        End Using
        Using des As New TripleDESCrypto(key, iv)
            Assert.Equal(plain, des.DecryptBytes(cipher))
        End Using
    End Sub

    <Fact>
    Public Sub Rc4MatchesPublishedVectorAndRoundTrips()
        Dim key As Byte() = Encoding.ASCII.GetBytes("Key")
        Dim cipher As Byte() = New RC4Managed(key).EncryptBytes(Encoding.ASCII.GetBytes("Plaintext"))
        Assert.Equal(Convert.FromHexString("BBF316E8D940AF0AD3"), cipher)
        ' A fresh instance is needed to decrypt, because RC4 state advances as bytes are
        ' processed.
        Assert.Equal("Plaintext", Encoding.ASCII.GetString(New RC4Managed(key).DecryptBytes(cipher)))

        ' One instance encrypting in two chunks goes on with the same keystream.
        Dim rc4 As New RC4Managed(key)
        Assert.Equal(cipher, rc4.EncryptBytes(Encoding.ASCII.GetBytes("Plain")).Concat(rc4.EncryptBytes(Encoding.ASCII.GetBytes("text"))))
    End Sub

    <Fact>
    Public Sub HashingMatchesFrameworkHmacAndSha1()
        Dim key As Byte() = Encoding.ASCII.GetBytes("key")
        Dim data As Byte() = Encoding.ASCII.GetBytes("The quick brown fox")
        ' The argument order differs: Hashing takes (data, key), while the framework HashData
        ' takes (key, data).
        Assert.Equal(System.Security.Cryptography.HMACSHA512.HashData(key, data), Hashing.HMACSHA512(data, key))
        Assert.Equal(System.Security.Cryptography.HMACSHA384.HashData(key, data), Hashing.HMACSHA384(data, key))
        Assert.Equal(System.Security.Cryptography.HMACSHA256.HashData(key, data), Hashing.HMACSHA256(data, key))
        Assert.Equal(System.Security.Cryptography.HMACSHA1.HashData(key, data), Hashing.HMACSHA1(data, key))
        Assert.Equal(System.Security.Cryptography.HMACMD5.HashData(key, data), Hashing.HMACMD5(data, key))
        Assert.Equal("a9993e364706816aba3e25717850c26c9cd0d89d", Convert.ToHexStringLower(Hashing.SHA1(Encoding.ASCII.GetBytes("abc"))))
    End Sub

    <Fact>
    Public Sub Lz4DecodesBlocksWithLongLiteralsAndOverlappingMatches()
        Dim random As New Random(1)
        Dim inputs As New List(Of Byte())
        ' 300 random bytes give LZ4 nothing to match, so the literal length overflows the token's
        ' 4 bits. 300 − 15 = 285 is stored as extra bytes 255 and 30.
        Dim literals As Byte() = New Byte(299) {}
        random.NextBytes(literals)
        inputs.Add(literals)
        ' Periods 1–7 give match offsets shorter than the match, so each copy reads bytes it has
        ' just written. Offsets under 8 are the ones an 8-byte-at-a-time copy cannot do directly.
        For offset As Integer = 1 To 7
            Dim noise As Byte() = New Byte(19) {}
            random.NextBytes(noise)
            ' The local copy keeps the lambda from capturing the loop variable, which VB warns
            ' about.
            Dim period As Integer = offset
            ' 65 is 'A', so period 3 gives "ABCABC…".
            Dim run As IEnumerable(Of Byte) = Enumerable.Range(0, 300).Select(Function(i) CByte(i Mod period + 65))
            ' Repeating the noise at the end adds a 20-byte match 320 bytes back (20 + 300).
            inputs.Add(noise.Concat(run).Concat(noise).ToArray())
        Next
        For Each input As Byte() In inputs
            Dim block As Byte() = Encode(input)
            ' The 32-bit and 64-bit decoders must both decode every block exactly.
            For Each decode As Func(Of Byte(), Byte(), Integer, Integer, Integer, Integer) In {
                    New Func(Of Byte(), Byte(), Integer, Integer, Integer, Integer)(AddressOf LZ4Decoder.LZ4_uncompress_safe32),
                    AddressOf LZ4Decoder.LZ4_uncompress_safe64}
                Dim output As Byte() = New Byte(input.Length - 1) {}
                ' The result is the count of compressed bytes read, which must be the whole block.
                Assert.Equal(block.Length, decode(block, output, 0, 0, output.Length))
                Assert.Equal(input, output)
            Next
        Next
    End Sub

    <Fact>
    Public Sub Lz4RejectsTruncatedAndCorruptBlocks()
        ' 21 characters × 20 = 420 bytes. The encoder first emits "abc" as literals, then matches
        ' back, so the offset sits at 1 + 3 = 4.
        Dim input As Byte() = Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat("abcabcabc-0123456789-", 20)))
        Dim block As Byte() = Encode(input)
        Dim corrupt As Byte() = CType(block.Clone(), Byte())
        ' The first token's match offset follows its literals; pointing it far back leaves the output.
        Dim offsetAt As Integer = 1 + (block(0) >> 4)
        ' An offset of 0xFFFF points 65535 bytes back, far before the start of a 420-byte output.
        corrupt(offsetAt) = &HFF
        corrupt(offsetAt + 1) = &HFF
        Dim output As Byte() = New Byte(input.Length - 1) {}
        ' An output limit 10 bytes short of the decoded size must give a negative result, not a
        ' partial write.
        Assert.True(LZ4Decoder.LZ4_uncompress_safe32(block, output, 0, 0, input.Length - 10) < 0)
        Assert.True(LZ4Decoder.LZ4_uncompress_safe64(block, output, 0, 0, input.Length - 10) < 0)
        Assert.True(LZ4Decoder.LZ4_uncompress_safe32(corrupt, output, 0, 0, input.Length) < 0)
        Assert.True(LZ4Decoder.LZ4_uncompress_safe64(corrupt, output, 0, 0, input.Length) < 0)
    End Sub

    <Fact>
    Public Sub TimestampUtilsGuessesFromRanges()
        ' Each sample lies in a different range. 5000000000 falls between the Unix seconds and
        ' Chromium seconds ranges, so no encoding is guessed.
        Dim samples As New Dictionary(Of Long, TimestampAlgorithm) From {
            {946684800, TimestampAlgorithm.UnixSeconds}, {15778368000, TimestampAlgorithm.ChromiumTimeSeconds},
            {946684800000, TimestampAlgorithm.UnixMilliseconds}, {12591158400000, TimestampAlgorithm.ChromiumTimeMilliseconds},
            {4133894400000000, TimestampAlgorithm.UnixMicroseconds}, {13000000000000000, TimestampAlgorithm.ChromiumTimeMicroseconds},
            {132000000000000000, TimestampAlgorithm.WindowsFiletime}, {5000000000, TimestampAlgorithm.Unknown}}
        For Each sample As KeyValuePair(Of Long, TimestampAlgorithm) In samples
            Assert.Equal(sample.Value, TimestampUtils.IdentifyAlgorithm(sample.Key))
            Assert.Equal(sample.Value, TimestampUtils.IdentifyAlgorithm(New Decimal?(sample.Key)))
        Next
        ' A Decimal? with no value gives Unknown instead of throwing.
        Assert.Equal(TimestampAlgorithm.Unknown, TimestampUtils.IdentifyAlgorithm(New Decimal?()))
        ' A fractional value is classified by its range like the whole number.
        Assert.Equal(TimestampAlgorithm.UnixSeconds, TimestampUtils.IdentifyAlgorithm(New Decimal?(946684800.5D)))

        ' The pairs straddle the cutoffs: up to 253402300799, the largest Unix second DateTime can
        ' hold, is seconds; above it is milliseconds up to 2^47 − 1 (140737488355327); and from
        ' 2^47 up is microseconds.
        Assert.Equal(TimestampResolution.Seconds, TimestampUtils.GetUnixResolution(253402300799L))
        Assert.Equal(TimestampResolution.Milliseconds, TimestampUtils.GetUnixResolution(253402300800L))
        Assert.Equal(TimestampResolution.Milliseconds, TimestampUtils.GetUnixResolution(140737488355327L))
        Assert.Equal(TimestampResolution.Microseconds, TimestampUtils.GetUnixResolution(140737488355328L))
        Assert.Equal(TimestampResolution.Seconds, TimestampUtils.GetUnixResolution(253402300799.0R))
        ' The Double overload uses the same cutoffs, so half a unit above 2^47 − 1 already counts
        ' as microseconds.
        Assert.Equal(TimestampResolution.Microseconds, TimestampUtils.GetUnixResolution(140737488355327.5R))
    End Sub

    Private Shared Function Encode(input As Byte()) As Byte()
        ' MaximumOutputSize is the worst-case size, so Encode cannot run out of room. The block is
        ' then trimmed to the bytes written.
        Dim block As Byte() = New Byte(LZ4Codec.MaximumOutputSize(input.Length) - 1) {}
        Dim length As Integer = LZ4Codec.Encode(input, 0, input.Length, block, 0, block.Length)
        Return block.Take(length).ToArray()
    End Function
End Class
