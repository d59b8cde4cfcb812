Imports System.IO
Imports System.Linq
Imports System.Text
Imports ValteRix.DiscUtils
Imports ValteRix.DiscUtils.Ntfs
Imports ValteRix.DiscUtils.Ntfs.Adapters
Imports Xunit

''' <summary>
''' Builds NTFS structures by hand or patches a real MFT record, then checks how the adapter,
''' AttributeList and SubBuffer read them.
''' </summary>
Public Class NtfsTests
    ''' <summary>Record 0 ($MFT) of an 8 MB image made by mkntfs, as stored on disk (fix-ups in place).</summary>
    Private Shared Function MftRecord() As Byte()
        ' Each call reads the file again, so a test can patch its own copy without affecting the
        ' others.
        Return File.ReadAllBytes(Path.Combine(AppContext.BaseDirectory, "Data", "ntfs", "mft0.bin"))
    End Function

    ''' <summary>An $ATTRIBUTE_LIST entry with its name at &amp;H1A, rounded up to 8 bytes.</summary>
    Private Shared Function ListEntry(type As AttributeType, name As String, vcn As Long, record As Long, id As Short) As Byte()
        ' The size is the 0x1A-byte header plus the UTF-16 name, rounded up to a multiple of 8.
        ' "$I30" gives 26 + 8 = 34, which rounds to 40; an empty name gives 26, which rounds to
        ' 32.
        Dim b(((&H1A + name.Length * 2 + 7) \ 8) * 8 - 1) As Byte
        BitConverter.GetBytes(CInt(type)).CopyTo(b, 0)
        ' The record length stored at offset 4 is the padded length, so the reader steps from one
        ' entry to the next by this value.
        BitConverter.GetBytes(CShort(b.Length)).CopyTo(b, 4)
        ' The name length is stored in characters, not bytes, and the name offset is always 0x1A.
        b(6) = CByte(name.Length) : b(7) = &H1A
        BitConverter.GetBytes(vcn).CopyTo(b, 8)
        ' A file reference keeps the record number in its low 48 bits and the sequence number in
        ' the top 16; here the sequence is 1.
        BitConverter.GetBytes(record Or (1L << 48)).CopyTo(b, &H10)
        BitConverter.GetBytes(id).CopyTo(b, &H18)
        Encoding.Unicode.GetBytes(name).CopyTo(b, &H1A)
        Return b
    End Function

    Private Shared Function ListValue() As Byte()
        ' Three entries of 32, 40 and 40 bytes make 112 bytes. The last two differ only in start
        ' VCN (0 and 16).
        Return ListEntry(AttributeType.StandardInformation, "", 0, 32, 0) _
            .Concat(ListEntry(AttributeType.IndexAllocation, "$I30", 0, 33, 4)) _
            .Concat(ListEntry(AttributeType.IndexAllocation, "$I30", 16, 34, 5)).ToArray()
    End Function

    <Fact>
    Public Sub AdapterReadsMftRecordOfFreshImage()
        Dim info As New MftEntryInfoAdapter(New MasterFileTableEntry(MftRecord()))
        Assert.Equal("$MFT", info.FileNameAttribute.Name)
        ' Only the low 48 bits are compared, which drops the sequence number. Record 5 is the NTFS
        ' root directory.
        Assert.Equal(5UL, info.FileNameAttribute.ParentDirectory And &HFFFFFFFFFFFFUL)
        Assert.Equal(FileNameNamespace.Win32AndDos, info.FileNameAttribute.Namespace)
        Assert.Equal(27648L, info.FileNameAttribute.RealSize)
        Assert.Equal(New DateTime(2026, 12, 15, 20, 43, 3, DateTimeKind.Utc), info.StandardInformationAttribute.CreationTime)
        Assert.Equal(FileAttributes.Hidden Or FileAttributes.System, info.StandardInformationAttribute.FileAttributes)
        ' The record has no object-id attribute, so the property is Nothing, not an empty object.
        Assert.Null(info.ObjectIdAttribute)
    End Sub

    <Fact>
    Public Sub AdapterKeepsEveryFileNameAndReturnsTheLast()
        Dim rec As Byte() = MftRecord()
        ' A copy of the $FILE_NAME attribute (at &H98) goes where the end marker was, renamed "$MFX".
        Array.Copy(rec, &H98, rec, &H190, &H68)
        ' The attribute's 0x18-byte resident header plus the name's offset of 0x42 in the value
        ' puts "$MFT" at 0x5A in the copy. Its fourth character sits at 0x5A + 6 = 0x60, and 0x190
        ' + 0x60 = 0x1F0.
        rec(&H1F0) = AscW("X"c)
        ' A new end marker goes right after the copy, at 0x190 + 0x68 = 0x1F8, so the reader stops
        ' after the second name.
        BitConverter.GetBytes(&HFFFFFFFFUI).CopyTo(rec, &H1F8)
        Dim info As New MftEntryInfoAdapter(New MasterFileTableEntry(rec))
        ' Both names are kept in record order, and the single FileNameAttribute property gives the
        ' last one read.
        Assert.Equal({"$MFT", "$MFX"}, info.FileNameAttributes.Select(Function(a) a.Name))
        Assert.Equal("$MFX", info.FileNameAttribute.Name)
    End Sub

    <Fact>
    Public Sub AttributeListReadsDumpsAndStaysSorted()
        Dim list As New AttributeList()
        ' ReadFrom returns the number of bytes consumed: 32 + 40 + 40 = 112.
        Assert.Equal(112, list.ReadFrom(ListValue(), 0))
        Assert.Equal(3, list.Count)
        Assert.Equal(112, list.Size)
        Dim third As AttributeListRecord = list.Last()
        Assert.Equal({AttributeType.IndexAllocation, 40US, 16UL, 34UL Or (1UL << 48), 5US, "$I30"},
                     New Object() {third.AttributeType, third.RecordLength, third.StartVcn, third.BaseFileReference, third.AttributeId, third.Name})
        Dim writer As New StringWriter()
        list.Dump(writer, "")
        Dim lines As String() = writer.ToString().Split(Environment.NewLine)
        ' Field labels are right-aligned, so their colons line up: 19 spaces plus "Type" and 4
        ' spaces plus "Base File Reference" both end at column 23.
        Assert.Equal({"ATTRIBUTE LIST", "  ATTRIBUTE LIST RECORD", "                   Type: StandardInformation"}, lines.Take(3))
        Assert.Contains("                   Name: $I30", lines)
        ' The reference is printed as its 48-bit record number, followed by the sequence number
        ' from the top 16 bits.
        Assert.Contains("    Base File Reference: MFT:34 (seq: 1)", lines)

        list.Add(New AttributeListRecord() With {.AttributeType = AttributeType.IndexAllocation, .Name = "$I30", .StartVcn = 8})
        list.Add(New AttributeListRecord() With {.AttributeType = AttributeType.IndexAllocation, .Name = "$Bad"})
        list.Add(New AttributeListRecord() With {.AttributeType = AttributeType.FileName})
        ' Add keeps the list sorted by type code (StandardInformation 0x10, FileName 0x30,
        ' IndexAllocation 0xA0), then by name ("$Bad" before "$I30"), then by start VCN. That is
        ' why $I30/8 lands between the entries read at 0 and 16.
        Assert.Equal({"StandardInformation/0", "FileName/0", "IndexAllocation$Bad/0", "IndexAllocation$I30/0", "IndexAllocation$I30/8", "IndexAllocation$I30/16"},
                     list.Select(Function(r) $"{r.AttributeType}{r.Name}/{r.StartVcn}"))
    End Sub

    <Fact>
    Public Sub AttributeListAttributeInMftRecordGivesEntries()
        Dim value As Byte() = ListValue()
        Dim rec As Byte() = MftRecord()
        ' A resident $ATTRIBUTE_LIST where the end marker was; it runs over the sector end at &H1FE.
        BitConverter.GetBytes(&H20).CopyTo(rec, &H190)
        BitConverter.GetBytes(&H18 + value.Length).CopyTo(rec, &H194)
        ' The value length goes to 0x190 + 0x10, and the value offset of 0x18 goes to 0x190 +
        ' 0x14. The value therefore starts at 0x1A8 and ends at 0x218, past the sector end at
        ' 0x200.
        BitConverter.GetBytes(value.Length).CopyTo(rec, &H1A0)
        rec(&H1A4) = &H18
        value.CopyTo(rec, &H1A8)
        BitConverter.GetBytes(&HFFFFFFFFUI).CopyTo(rec, &H1A8 + value.Length)
        ' Fix-up as NTFS writes it: the sector's last two bytes go into the update sequence array.
        rec(&H32) = rec(&H1FE) : rec(&H33) = rec(&H1FF) : rec(&H1FE) = rec(&H30) : rec(&H1FF) = rec(&H31)

        ' Single throws unless exactly one $ATTRIBUTE_LIST attribute is found, which also checks
        ' that the patched end marker is honoured.
        Dim entries = New MasterFileTableEntry(rec).Attributes.OfType(Of AttributeListAttribute)().Single().Entries
        Assert.Equal({"StandardInformation  0 32", "IndexAllocation $I30 0 33", "IndexAllocation $I30 16 34"},
                     entries.Select(Function(e) $"{e.AttributeType} {e.Name} {e.StartVcn} {e.BaseFileReference And &HFFFFFFFFFFFFUL}"))
    End Sub

    <Fact>
    Public Sub SubBufferStaysInsideItsWindow()
        ' Each byte equals its own index, so the data read back shows which parent offsets were
        ' used.
        Dim parent As New ByteArrayBuffer(Enumerable.Range(0, 100).Select(Function(i) CByte(i)).ToArray())
        ' The window maps its offsets 0 to 19 onto parent offsets 10 to 29.
        Dim window As New SubBuffer(parent, 10, 20)
        Dim buf(29) As Byte
        ' 30 bytes are asked for at offset 15, but only 20 − 15 = 5 remain. These are parent bytes
        ' 25 to 29.
        Assert.Equal(5, window.Read(15, buf, 0, 30))
        Assert.Equal(New Byte() {25, 26, 27, 28, 29}, buf.Take(5))
        ' A read at the window's end returns 0 instead of throwing.
        Assert.Equal(0, window.Read(20, buf, 0, 1))
        ' 90 + 20 = 110 runs past the 100-byte parent, so the constructor rejects it.
        Assert.Throws(Of ArgumentException)(Function() New SubBuffer(parent, 90, 20))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() window.Read(0, buf, 0, -1))
        ' Writing 6 bytes at 15 would end at 21, past the window's length of 20. A write is
        ' rejected instead of being shortened the way a read is.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() window.Write(15, buf, 0, 6))
        ' The window has one extent from 0 with length 20. Asking for 5 to 100 clips it to start 5
        ' and length 15.
        Assert.Equal({0L, 20L, 5L, 15L}, {window.Extents.Single(), window.GetExtentsInRange(5, 100).Single()}.SelectMany(Function(e) {e.Start, e.Length}))
    End Sub
End Class
