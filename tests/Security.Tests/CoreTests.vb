Imports System.IO
Imports RENLAVO.Sources.Devices
Imports System.Text
Imports ValteRix
Imports ValteRix.Converters
Imports ValteRix.Patterns
Imports Xunit

''' <summary>
''' Checks small helpers in isolation: device text, operating-system naming, date patterns, debug
''' dumps, the text formatter, string validators, nullable converters and the singleton base.
''' </summary>
Public Class CoreTests
    <Fact>
    Public Sub DiskDriveToStringShowsIndexAndCaption()
        Dim drive As New Win32DiskDrive With {.Caption = "Disk A", .Index = 1}
        ' The text is "DISK ", then the index, a colon, a space and the caption, so Index 1 with
        ' "Disk A" gives "DISK 1: Disk A".
        Assert.Equal("DISK 1: Disk A", drive.ToString())
    End Sub

    <Fact>
    Public Sub OperatingSystemNamesVersionsAndFallsBack()
        Assert.Equal("he", ValteRix.OperatingSystem.GetOSNameFromVersion(5, 1))
        Assert.Equal("hb", ValteRix.OperatingSystem.GetOSNameFromVersion(6, 3))
        Assert.Equal("gx", ValteRix.OperatingSystem.GetOSNameFromVersion(10, 0))
        ' Pairs that match no known version get one shared fallback name; 6.9 and 7.0 both land on
        ' it, so an unknown minor number and an unknown major number end in the same branch.
        Assert.Equal("gw", ValteRix.OperatingSystem.GetOSNameFromVersion(6, 9))
        Assert.Equal("gw", ValteRix.OperatingSystem.GetOSNameFromVersion(7, 0))
    End Sub

    <Fact>
    Public Sub DateTimePatternsHoldInvariantPatternsSorted()
        Dim patterns As String() = DateTimePatterns.GetAllDateTimePatterns()
        Assert.Contains("MM/dd/yyyy", patterns)
        Assert.Contains("yyyy'-'MM'-'dd'T'HH':'mm':'ss", patterns)
        ' Fourteen patterns carry this prefix. The count is fixed, so a pattern added to or
        ' dropped from that group breaks the test.
        Assert.Equal(14, patterns.Count(Function(p) p.StartsWith("qz(")))
        ' Each neighbouring pair has to compare in order under the default String.Compare, which
        ' is culture-sensitive. The whole array is therefore sorted by that comparison, not by
        ' ordinal order.
        For i As Integer = 1 To patterns.Length - 1
            Assert.True(String.Compare(patterns(i - 1), patterns(i)) <= 0)
        Next
    End Sub

    <Fact>
    Public Sub DebugHelperWritesDataStreamsBytesAndObjects()
        ' The GUID folder and its "dump" child do not exist yet, so the read that passes below
        ' shows that DumpData creates the missing folders itself.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), "dump")
        DebugHelper.DumpData(folder, "a.bin", New Byte() {1, 2, 3})
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Path.Combine(folder, "a.bin")))

        Dim stream As New MemoryStream(New Byte() {10, 11, 12, 13, 14, 15, 16, 17, 18, 19})
        ' The position is moved to the middle, but the file still has to equal all ten bytes.
        ' DumpStream writes the whole stream whatever its current position.
        stream.Position = 5
        DebugHelper.DumpStream(folder, "b.bin", stream)
        Assert.Equal(stream.ToArray(), File.ReadAllBytes(Path.Combine(folder, "b.bin")))

        Dim outFile As String = Path.Combine(folder, "bytes.txt")
        DebugHelper.DumpBytes(New BinaryReader(stream), 4, 2, outFile)
        ' The expected line has the stream's bytes at indexes 2 through 7 (values 12 to 17) as
        ' two-digit upper-case hex separated by spaces, then ", 4".
        Assert.Equal("0C 0D 0E 0F 10 11, 4", File.ReadAllLines(outFile)(0))

        ' PrintObject returns "[null]" for Nothing. For an object it lists each property as "Name:
        ' value", so an unset SerialNumber still shows with an empty value, and a string shows its
        ' Length property.
        Assert.Equal("[null]", DebugHelper.PrintObject(Nothing))
        Dim text As String = DebugHelper.PrintObject(New Win32DiskDriveInfo With {.Model = "M1"})
        Assert.Contains("Model: M1", text)
        Assert.Contains("SerialNumber: ", text)
        Assert.Contains("Length: 3", DebugHelper.PrintObject("abc"))
    End Sub

    <Fact>
    Public Sub TextFormatterRowsLineUpUnderHeader()
        Dim formatter As New TextFormatter()
        formatter.AppendTitle("Header")
        ' Offset 16 is written as "0x" plus eight upper-case hex digits, "0x00000010". The row
        ' lookup below depends on that exact width.
        formatter.Append(16L, CByte(&HAB), "one byte")
        formatter.AppendString("text", "a string")
        Dim lines As String() = formatter.ToString().Split({Environment.NewLine}, StringSplitOptions.None)
        Dim header As String = lines.First(Function(l) l.StartsWith("Offset"))
        Dim byteRow As String = lines.First(Function(l) l.StartsWith("0x00000010 "))
        Dim stringRow As String = lines.First(Function(l) l.EndsWith("a string"))
        ' The cells are found by the column positions of the header words. Every row must start
        ' each cell at the same character index as its header, whatever the length of the text
        ' before it.
        Dim typeColumn As Integer = header.IndexOf("Type")
        Dim dataColumn As Integer = header.IndexOf("Data")
        Dim infoColumn As Integer = header.IndexOf("Information")
        Assert.Equal("Byte", byteRow.Substring(typeColumn, dataColumn - typeColumn).Trim())
        Assert.Equal("0xAB", byteRow.Substring(dataColumn, infoColumn - dataColumn).Trim())
        Assert.Equal("one byte", byteRow.Substring(infoColumn))
        Assert.Equal("String", stringRow.Substring(typeColumn, dataColumn - typeColumn).Trim())
        Assert.Equal("a string", stringRow.Substring(infoColumn))
    End Sub

    <Fact>
    Public Sub ValidatorsTruncateAtNullAndStopAtInvalidBytes()
        ' C3 A9 is the UTF-8 form of é. The zero at index 2 ends the string, so 0x41 after it is
        ' dropped. Length counts the 2 bytes before the null, and OriginalLength keeps all 4.
        Dim utf8 As New UTF8Validator(New Byte() {&HC3, &HA9, 0, &H41})
        Assert.Equal("é", utf8.Value)
        Assert.Equal(2, utf8.Length)
        Assert.Equal(4, utf8.OriginalLength)
        Assert.False(utf8.DecoderException)

        ' FF can never occur in UTF-8. Decoding stops in front of it, sets DecoderException and
        ' keeps "AB" (2 bytes); the 0x43 after it is not read.
        Dim badUtf8 As New UTF8Validator(New Byte() {&H41, &H42, &HFF, &H43})
        Assert.True(badUtf8.DecoderException)
        Assert.Equal("AB", badUtf8.Value)
        Assert.Equal(2, badUtf8.Length)

        Dim utf16 As New UTF16Validator(Encoding.Unicode.GetBytes("Hi"))
        Assert.Equal("Hi", utf16.Value)
        ' Length is in bytes, not characters: "Hi" is two UTF-16 code units, which is 4 bytes.
        Assert.Equal(4, utf16.Length)
        ' Read little-endian, 41 00 is 'A' and 00 DC is U+DC00, a low surrogate with no high
        ' surrogate before it. Decoding stops there, so "A" and 2 bytes remain of the 6.
        Dim badUtf16 As New UTF16Validator(New Byte() {&H41, 0, 0, &HDC, &H42, 0})
        Assert.True(badUtf16.DecoderException)
        Assert.Equal("A", badUtf16.Value)
        Assert.Equal(2, badUtf16.Length)
        Assert.Equal(6, badUtf16.OriginalLength)
    End Sub

    <Fact>
    Public Sub ConvertNullableMapsNothingToNoValue()
        ' Nothing gives an empty Nullable and not zero. A string is parsed, and 65535 is the
        ' largest value UInt16 can hold.
        Assert.False(ConvertNullable.ToInt32(Nothing).HasValue)
        Assert.Equal(42, ConvertNullable.ToInt32("42").Value)
        Assert.Equal(65535US, ConvertNullable.ToUInt16(65535).Value)
        Dim id As Guid = Guid.NewGuid()
        Assert.Equal(id, ConvertNullable.ToGuid(id).Value)
        Assert.False(ConvertNullable.ToDateTime(Nothing).HasValue)
    End Sub

    ''' <summary>
    ''' The private constructor stops code outside from making instances, but the test below shows
    ''' that Instance still yields an object.
    ''' </summary>
    Private NotInheritable Class OnlyOne
        Inherits SingletonBase(Of OnlyOne)
        Private Sub New()
        End Sub
    End Class

    <Fact>
    Public Sub SingletonBaseGivesOneInstance()
        Assert.NotNull(OnlyOne.Instance)
        ' Repeated reads of Instance must return the same reference, not a new object each time.
        Assert.Same(OnlyOne.Instance, OnlyOne.Instance)
    End Sub
End Class
