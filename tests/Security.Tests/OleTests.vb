Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports OpenMcdf
Imports ValteRix.OLE
Imports Xunit

''' <summary>
''' Builds a compound file with OpenMcdf and a property-set stream by hand, then checks that
''' CompoundFile and PropertySetStore read them back and reject damaged input.
''' </summary>
Public Class OleTests

    ''' <summary>
    ''' 100 bytes is below the 4096-byte mini-stream cutoff, so this data is stored in the mini
    ''' stream.
    ''' </summary>
    Private Shared ReadOnly SmallData As Byte() = Enumerable.Range(0, 100).Select(Function(i) CByte(i)).ToArray()
    ''' <summary>
    ''' 5000 bytes needs regular sectors. 251 does not divide 512, so each sector holds a different
    ''' byte run, and a misordered sector chain would show in the comparison.
    ''' </summary>
    Private Shared ReadOnly LargeData As Byte() = Enumerable.Range(0, 5000).Select(Function(i) CByte(i Mod 251)).ToArray()
    Private Shared ReadOnly Created As New DateTime(2020, 1, 2, 3, 4, 5, DateTimeKind.Utc)
    ''' <summary>
    ''' A leading character 5 marks a property-set stream. The name checks below expect it to be
    ''' stripped.
    ''' </summary>
    Private Shared ReadOnly SummaryName As String = ChrW(5) & "SummaryInformation"

    ''' <summary>
    ''' A type tag and its value bytes, padded to a multiple of 4 as [MS-OLEPS] stores them.
    ''' </summary>
    Private Shared Function Tagged(ByVal type As VarType, ParamArray parts As Byte()()) As Byte()
        ' The type is written as a 4-byte integer: the 16-bit VT value followed by 16 zero padding
        ' bits.
        Dim data As New List(Of Byte)(BitConverter.GetBytes(CInt(type)))
        For Each part As Byte() In parts
            data.AddRange(part)
        Next
        Do While data.Count Mod 4 <> 0
            data.Add(0)
        Loop
        Return data.ToArray()
    End Function

    ''' <summary>
    ''' A SummaryInformation stream: the 48-byte header, then one property set at offset 48.
    ''' </summary>
    Private Shared Function SummaryInformation() As Byte()
        ' The SortedDictionary keeps the ids ascending, so the offset table and the values are
        ' written in the same order. Id 1 is the code page, 1252; the LPSTR count of 5 includes
        ' its terminator, and the LPWSTR count of 4 is characters, "Ann" plus the null.
        Dim values As New SortedDictionary(Of Integer, Byte()) From {
            {1, Tagged(VarType.VT_I2, BitConverter.GetBytes(CShort(1252)))},
            {2, Tagged(VarType.VT_LPSTR, BitConverter.GetBytes(5), New Byte() {&H43, &H61, &H66, &HE9, 0})},
            {4, Tagged(VarType.VT_LPWSTR, BitConverter.GetBytes(4), Encoding.Unicode.GetBytes("Ann" & ChrW(0)))},
            {12, Tagged(VarType.VT_FILETIME, BitConverter.GetBytes(Created.ToFileTimeUtc()))},
            {14, Tagged(VarType.VT_I4, BitConverter.GetBytes(3))},
            {19, Tagged(VarType.VT_BOOL, BitConverter.GetBytes(CShort(-1)))}}
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            ' Header fields: byte order (-2 written as FE FF), version 0, a 4-byte system
            ' identifier, a 16-byte zero CLSID and a set count of 1 at offset 24.
            w.Write(CShort(-2)) : w.Write(CShort(0)) : w.Write(&H20006) : w.Write(New Byte(15) {}) : w.Write(1)
            ' The format id fills offsets 28 to 43. The set's offset, 48, fills 44 to 47, which is
            ' where the header ends.
            w.Write(New Guid("F29F85E0-4FF9-1068-AB91-08002B27B3D9").ToByteArray()) : w.Write(48)
            ' Offsets count from the section start: 4 bytes of size, 4 of count, then 8 per
            ' id/offset pair. Six properties give 56, so the code-page value begins at 48 + 56 + 4
            ' = 108.
            Dim offset As Integer = 8 + 8 * values.Count
            w.Write(offset + values.Values.Sum(Function(v) v.Length)) : w.Write(values.Count)
            ' Each id is paired with the running offset of its value, which is then moved past
            ' that value's padded length.
            For Each item In values
                w.Write(item.Key) : w.Write(offset)
                offset += item.Value.Length
            Next
            For Each value As Byte() In values.Values
                w.Write(value)
            Next
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' A compound file written by OpenMcdf with a mini stream, a regular stream and a property set.
    ''' </summary>
    Private Shared Function CompoundFileBytes() As Byte()
        Using ms As New MemoryStream()
            ' The root storage is closed before ms is read below. LeaveOpen keeps it from closing
            ' ms as it does so.
            Using root As RootStorage = RootStorage.Create(ms, OpenMcdf.Version.V3, StorageModeFlags.LeaveOpen)
                For Each item In {("Small", SmallData), ("Large", LargeData), (SummaryName, SummaryInformation())}
                    Using s As CfbStream = root.CreateStream(item.Item1)
                        s.Write(item.Item2, 0, item.Item2.Length)
                    End Using
                Next
            End Using
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Bytes(ByVal stream As Stream) As Byte()
        ' DirectCast throws unless GetStream hands back a MemoryStream, so the tests rely on the
        ' streams being fully in memory.
        Return DirectCast(stream, MemoryStream).ToArray()
    End Function

    ''' <summary>
    ''' Shared by both loading paths, so a file opened by path and one opened from a stream at an
    ''' offset must give identical results.
    ''' </summary>
    Private Shared Sub AssertReads(ByVal cf As CompoundFile)
        Dim names As List(Of String) = cf.DirectoryEntries.Select(Function(e) e.Name).ToList()
        Assert.Contains("Small", names)
        Assert.Contains("Large", names)
        Assert.True(cf.ContainsStream("Large"))
        Assert.False(cf.ContainsStream("Missing"))
        ' ContainsPropertySet takes the name without the leading character 5. "Small" is a plain
        ' stream, so it is not a property set.
        Assert.True(cf.ContainsPropertySet("SummaryInformation"))
        Assert.False(cf.ContainsPropertySet("Small"))
        Assert.False(cf.DirectoryEntries.First(Function(e) e.Name = "Small").IsPropertySet)
        Assert.Equal("SummaryInformation", cf.DirectoryEntries.First(Function(e) e.Name = SummaryName).GetPropertySetName())
        Assert.Equal(SmallData, Bytes(cf.GetStream("Small")))
        Assert.Equal(LargeData, Bytes(cf.GetStream("Large")))
        Assert.Null(cf.GetStream("Missing"))
        Dim debug As String = cf.DebugData
        Assert.Contains("Large", debug)
        Assert.Contains("SummaryInformation", debug)
        ' DebugData shows the names without the control character 5.
        Assert.Equal(-1, debug.IndexOf(ChrW(5)))
    End Sub

    <Fact>
    Public Sub CompoundFile_ReadsFromPathAndFromStreamAtOffset()
        Dim data As Byte() = CompoundFileBytes()
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "ole-" & Guid.NewGuid().ToString("N") & ".cfb")
        File.WriteAllBytes(path, data)
        Try
            Using cf As New CompoundFile(path)
                Assert.Equal(path, cf.FilePath)
                AssertReads(cf)
            End Using
        Finally
            File.Delete(path)
        End Try

        ' 1000 filler bytes come before the file. Passing 1000 as the start offset makes every
        ' sector position count from there, not from the stream's beginning.
        Dim shifted As Byte() = Enumerable.Repeat(CByte(&HAA), 1000).Concat(data).ToArray()
        Using cf As New CompoundFile(New MemoryStream(shifted), 1000)
            AssertReads(cf)
        End Using
    End Sub

    <Fact>
    Public Sub CompoundFile_ErrorPaths()
        ' An empty path, an empty stream and a decompressing stream with no data all fail with
        ' CFException. A missing file surfaces as an IOException-derived error instead.
        Assert.Throws(Of CFException)(Function() New CompoundFile(String.Empty))
        Assert.Throws(Of CFException)(Function() New CompoundFile(New MemoryStream()))
        Assert.Throws(Of CFException)(Function() New CompoundFile(New GZipStream(New MemoryStream(), CompressionMode.Decompress)))
        Assert.ThrowsAny(Of IOException)(Function() New CompoundFile(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))))

        ' A file cut after its header fails to load and is closed again.
        Dim headerOnly As String = IO.Path.Combine(IO.Path.GetTempPath(), "ole-" & Guid.NewGuid().ToString("N") & ".cfb")
        ' The first 512 bytes are the header sector alone, so every sector the header refers to is
        ' missing.
        File.WriteAllBytes(headerOnly, CompoundFileBytes().Take(512).ToArray())
        Try
            Assert.Throws(Of CFCorruptedFileException)(Function() New CompoundFile(headerOnly))
            ' On Linux, /proc/self/fd lists this process's open handles. No entry linking to the
            ' file shows that the constructor released it after failing.
            Assert.DoesNotContain(headerOnly, Directory.GetFiles("/proc/self/fd").Select(Function(fd) New FileInfo(fd).LinkTarget))
        Finally
            File.Delete(headerOnly)
        End Try

        ' Points the FAT entry of the large stream's first sector past the end of the table.
        Dim data As Byte() = CompoundFileBytes()
        Dim start As Integer
        Using cf As New CompoundFile(New MemoryStream(data))
            start = cf.DirectoryEntries.First(Function(e) e.Name = "Large").SectorID
        End Using
        ' Offset 76 holds the first FAT sector's id. The 512-byte header comes first, so sector n
        ' starts at (n + 1) × 512, and each FAT entry is 4 bytes.
        Dim fatOffset As Integer = (BitConverter.ToInt32(data, 76) + 1) * 512
        ' Sector 100000 lies beyond the table. Opening the file still works, but following the
        ' Large stream's chain must fail with CFCorruptedFileException.
        BitConverter.GetBytes(100000).CopyTo(data, fatOffset + 4 * start)
        Using cf As New CompoundFile(New MemoryStream(data))
            Assert.Throws(Of CFCorruptedFileException)(Function() cf.GetStream("Large"))
        End Using
    End Sub

    <Fact>
    Public Sub PropertySetStore_DecodesSummaryInformation()
        Dim store As New PropertySetStore()
        ' The code page (id 1) goes into CodePage and is left out of Properties. That is why the
        ' keys expected below start at 2.
        store.ReadFrom(SummaryInformation())
        Dim propertySet As PropertySet = Assert.Single(store.PropertySets)
        Assert.Equal(1252, propertySet.CodePage)
        Dim expected As New Dictionary(Of Integer, (VarType, Object)) From {
            {2, (VarType.VT_LPSTR, "Café")}, {4, (VarType.VT_LPWSTR, "Ann")}, {12, (VarType.VT_FILETIME, Created)},
            {14, (VarType.VT_I4, 3)}, {19, (VarType.VT_BOOL, True)}}
        Assert.Equal(expected.Keys.ToArray(), propertySet.Properties.Keys.ToArray())
        For Each item In expected
            Assert.Equal(item.Value.Item1, propertySet.Properties(item.Key).Type)
            Assert.Equal(item.Value.Item2, propertySet.Properties(item.Key).Data)
        Next

        ' UTF-8 (65001) is stored as the VT_I2 value -535.
        Dim utf8 As Byte() = SummaryInformation()
        ' Offset 108 is the code-page value traced in SummaryInformation. As a signed 16-bit
        ' value, 65001 − 65536 = −535, so the reader must treat it as unsigned to get 65001.
        BitConverter.GetBytes(CShort(-535)).CopyTo(utf8, 108)
        store = New PropertySetStore()
        store.ReadFrom(utf8)
        Assert.Equal(65001, store.PropertySets.Single().CodePage)

        ' A VT_NULL value's text starts with this prefix.
        Assert.StartsWith("qz(", New PropertyValue With {.Type = VarType.VT_NULL}.ToString())
    End Sub

    <Fact>
    Public Sub PropertySetStore_RejectsBadHeaders()
        ' Byte order, version, set count: each patched into a valid stream.
        For Each patch In {(0, &HFEFFS), (2, CShort(2)), (24, CShort(3))}
            Dim data As Byte() = SummaryInformation()
            BitConverter.GetBytes(patch.Item2).CopyTo(data, patch.Item1)
            Assert.Throws(Of InvalidPropertySetExeception)(Sub() Call New PropertySetStore().ReadFrom(data))
        Next

        ' A property count whose table runs past the end of the stream.
        Dim truncated As Byte() = SummaryInformation()
        ' Offset 52 is the section's property count. 1000 pairs would need 8000 bytes of table, so
        ' reading it runs out of stream.
        BitConverter.GetBytes(1000).CopyTo(truncated, 52)
        Assert.Throws(Of EndOfStreamException)(Sub() Call New PropertySetStore().ReadFrom(truncated))
    End Sub

End Class
