Imports System.IO
Imports System.Text
Imports ValteRix.Shell
Imports Xunit

''' <summary>
''' Builds shell item ID lists and hidden-item blocks by hand, then checks the paths, times,
''' attributes and block values the readers report.
''' </summary>
Public Class ShellTests
    ''' <summary>
    ''' These are local, unspecified-kind times with even seconds. FAT time stores seconds divided
    ''' by 2, so odd seconds would not read back exactly.
    ''' </summary>
    Private Shared ReadOnly Modified As New DateTime(2020, 5, 17, 10, 30, 20)
    Private Shared ReadOnly Created As New DateTime(2019, 1, 2, 3, 4, 6)
    Private Shared ReadOnly Accessed As New DateTime(2021, 12, 31, 23, 58, 58)

    ''' <summary>
    ''' An item as Windows writes it: a 2-byte size that counts itself, then what build writes.
    ''' </summary>
    Private Shared Function Item(build As Action(Of BinaryWriter)) As Byte()
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            ' Room is kept for the size, which is filled in once the length is known. The root
            ' item comes to 2 + 2 + 16 = 20.
            w.Write(CUShort(0))
            build(w)
            ms.Position = 0
            w.Write(CUShort(ms.Length))
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Root(clsId As Guid) As Byte()
        Return Item(Sub(w)
                        w.Write(New Byte() {&H1F, &H50})
                        w.Write(clsId.ToByteArray())
                    End Sub)
    End Function

    ''' <summary>
    ''' FAT date in the low 16 bits, FAT time in the high 16 bits.
    ''' </summary>
    Private Shared Function Fat(t As DateTime) As UInteger
        ' The year minus 1980 goes in bits 9 to 15, the month in 5 to 8 and the day in 0 to 4. For
        ' Modified: 40 << 9 | 5 << 5 | 17 = 20657, and the time is 10 << 11 | 30 << 5 | 10 =
        ' 21450.
        Dim fatDate = ((t.Year - 1980) << 9) Or (t.Month << 5) Or t.Day
        Dim fatTime = (t.Hour << 11) Or (t.Minute << 5) Or (t.Second \ 2)
        Return CUInt(fatDate) Or (CUInt(fatTime) << 16)
    End Function

    ''' <summary>
    ''' A folder (&amp;H31) or file (&amp;H32) entry ending with its 0xBEEF0004 block (version 9,
    ''' or 3 as Windows XP writes it), whose last two bytes hold the block's offset in the item.
    ''' </summary>
    Private Shared Function Entry(type As Byte, shortName As String, longName As String, attributes As FileAttributes, Optional version As UShort = 9) As Byte()
        Return Item(Sub(w)
                        ' The header is the type, a zero byte, a 4-byte size of 0, the modified
                        ' FAT time and 16-bit attributes.
                        w.Write(type) : w.Write(CByte(0)) : w.Write(0UI) : w.Write(Fat(Modified)) : w.Write(CShort(attributes))
                        w.Write(Encoding.ASCII.GetBytes(shortName & ChrW(0)))
                        ' The name is padded to an even length so the block that follows starts on
                        ' a 2-byte boundary.
                        If w.BaseStream.Position Mod 2 = 1 Then w.Write(CByte(0))
                        ' The position counts from the start of the item including its size field,
                        ' so the offset written last is relative to the whole item.
                        Dim offset = CUShort(w.BaseStream.Position)
                        Dim name = Encoding.Unicode.GetBytes(longName & ChrW(0))
                        ' The fixed part counts size 2, version 2, signature 4, two FAT times 8,
                        ' the trailing offset 2, plus 4 bytes for version 3 or 30 for version 9.
                        ' That gives 22 or 48, plus the name bytes.
                        w.Write(CUShort(If(version = 3, 22, 48) + name.Length)) : w.Write(version) : w.Write(&HBEEF0004)
                        w.Write(Fat(Created)) : w.Write(Fat(Accessed))
                        If version = 3 Then
                            w.Write(CUShort(&H14)) : w.Write(CUShort(0))
                        Else
                            w.Write(CUShort(&H2E)) : w.Write(New Byte(27) {})
                        End If
                        w.Write(name) : w.Write(offset)
                    End Sub)
    End Function

    Private Shared Function ReadList(ParamArray items As Byte()()) As ItemIDListReader
        ' Two zero bytes end the list as an item of size 0.
        Dim bytes = items.SelectMany(Function(b) b).Concat(New Byte() {0, 0}).ToArray()
        Dim list As New ItemIDList(bytes.Length)
        list.ReadFrom(New BinaryReader(New MemoryStream(bytes)))
        Assert.Equal(items.Length, list.Items.Count)
        ' ToArray must give back exactly the input bytes, terminator included.
        Assert.Equal(bytes, list.ToArray())
        Dim idReader As New ItemIDListReader()
        idReader.ReadFromIDList(list.Items)
        Return idReader
    End Function

    <Fact>
    Public Sub MyComputerListGivesPathTimesAndAttributes()
        Dim volume = Item(Sub(w)
                              w.Write(CByte(&H2F))
                              ' The volume item is 0x2F, then "C:\" padded with nulls to 22 bytes.
                              w.Write(Encoding.ASCII.GetBytes("C:\" & New String(ChrW(0), 19)))
                          End Sub)
        Dim file = Entry(&H32, "NOTEPAD.EXE", "notepad.exe", FileAttributes.Archive Or FileAttributes.ReadOnly)
        Dim result = ReadList(Root(ShellFolder.CLSIDMyComputer), volume,
                              Entry(&H31, "WINDOWS", "Windows", FileAttributes.Directory), file)
        ' The path joins the volume with each entry's long name. The modified time comes from the
        ' file entry's header, and the created and accessed times from its 0xBEEF0004 block.
        Assert.Equal("C:\Windows\notepad.exe", result.FullPath)
        Assert.Equal(Modified, result.LastModified)
        Assert.Equal(Created, result.Created)
        Assert.Equal(Accessed, result.Accessed)
        Assert.Equal(FileAttributes.Archive Or FileAttributes.ReadOnly, result.Attributes)
        ' Data leaves out the 2-byte size field, yet Length shows the full item length, Data's
        ' length plus 2.
        Assert.Equal("Type: 0x32 Length: " & file.Length, New ItemID With {.Data = file.Skip(2).ToArray()}.ToString())

        ' Windows XP writes version 3 blocks, whose long name follows a 2-byte size.
        Dim xp = ReadList(Root(ShellFolder.CLSIDMyComputer), volume,
                          Entry(&H31, "WINDOWS", "WINDOWS", FileAttributes.Directory, 3),
                          Entry(&H32, "NOTEPAD.EXE", "notepad.exe", FileAttributes.Archive, 3))
        ' Version 3 blocks are read for their long names as well; the path shows "WINDOWS" from
        ' the long name.
        Assert.Equal("C:\WINDOWS\notepad.exe", xp.FullPath)
    End Sub

    <Fact>
    Public Sub NetworkAndInternetExplorerRootsGivePaths()
        Dim network = ReadList(Root(ShellFolder.CLSIDNetworkComputersAndDevices),
                               Item(Sub(w)
                                        ' After the three header bytes come three null-terminated
                                        ' ASCII strings: location, network type and description.
                                        ' The location becomes the start of the path.
                                        w.Write(New Byte() {&HC3, 1, &H81})
                                        w.Write(Encoding.ASCII.GetBytes("\\srv\docs" & ChrW(0) & "Microsoft Network" & ChrW(0) & "Team docs" & ChrW(0)))
                                    End Sub),
                               Entry(&H31, "REPORTS", "Reports", FileAttributes.Directory))
        Assert.Equal("\\srv\docs\Reports\", network.FullPath)
        Assert.Equal("Microsoft Network", network.NetworkType)
        Assert.Equal("Team docs", network.Description)

        ' The Uri item's last two bytes give the position in its data of the extra block: four
        ' 16-bit values, then the fragment.
        Dim web = ReadList(Root(ShellFolder.CLSIDInternetExplorer),
                           Item(Sub(w)
                                    ' Type 0x61 with 0x80, then the code page as an Int32; the
                                    ' test expects 1252 back in CodePage.
                                    w.Write(New Byte() {&H61, &H80}) : w.Write(1252)
                                    w.Write(Encoding.Unicode.GetBytes("http://example.com/page" & ChrW(0)))
                                    ' Subtracting 2 turns the position from the item's start into
                                    ' one from its data, since the data excludes the size field.
                                    Dim extra = CShort(w.BaseStream.Position - 2)
                                    ' Eight zero bytes make the four 16-bit values, then the
                                    ' fragment that the reader appends to the URL.
                                    w.Write(New Byte(7) {}) : w.Write(Encoding.Unicode.GetBytes("#top" & ChrW(0))) : w.Write(extra)
                                End Sub))
        Assert.Equal("http://example.com/page#top", web.FullPath)
        Assert.Equal(1252, web.CodePage)
    End Sub

    <Fact>
    Public Sub ListLongerThanStreamThrows()
        Dim list As New ItemIDList(100)
        ' The list declares 100 bytes but the stream has only 10, so reading throws instead of
        ' returning a partial list.
        Assert.Throws(Of InvalidItemIDListException)(Sub() list.ReadFrom(New BinaryReader(New MemoryStream(New Byte(9) {}))))

        Dim empty As New ItemIDList(0)
        ' A declared size of 0 reads nothing and leaves the list empty.
        empty.ReadFrom(New BinaryReader(New MemoryStream(New Byte(9) {})))
        Assert.Empty(empty.ToArray())
    End Sub

    Private Shared Function Block(id As Integer, version As UShort, payload As Byte(), check As UShort) As Byte()
        Using ms As New MemoryStream(), w As New BinaryWriter(ms)
            ' The 10 counts the size field 2, version 2, id 4 and the 2-byte check that ends the
            ' block.
            w.Write(CUShort(10 + payload.Length)) : w.Write(version) : w.Write(id) : w.Write(payload) : w.Write(check)
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function TryReadBlocks(items As HiddenItems, ParamArray blocks As Byte()()) As Boolean
        Return items.TryRead(New BinaryReader(New MemoryStream(blocks.SelectMany(Function(b) b).ToArray())))
    End Function

    <Fact>
    Public Sub HiddenItemsReadBlocksUntilUnknownOrTruncated()
        Dim times = {Created, Modified, Accessed}
        ' The payload is 4 zero bytes followed by three 8-byte FILETIMEs, 28 bytes in all.
        Dim payload = BitConverter.GetBytes(0).Concat(times.SelectMany(Function(t) BitConverter.GetBytes(t.ToFileTimeUtc()))).ToArray()
        Dim items As New HiddenItems(Encoding.Unicode)
        Assert.True(TryReadBlocks(items, Block(&HBEEF0025, 1, payload, 20), Block(&HBEEF0026, 0, payload, 22), Block(&HBEEF0029, 0, {1, 2}, 24)))
        Assert.Equal(3, items.Count)
        Dim b25 = Assert.IsType(Of HiddenItemBlock25)(items(0))
        Assert.Equal(times, {b25.UnknownTime1, b25.UnknownTime2, b25.UnknownTime3})
        Dim b26 = Assert.IsType(Of HiddenItemBlock26)(items(1))
        Assert.Equal(times, {b26.UnknownTime1, b26.UnknownTime2, b26.UnknownTime3})
        ' Each block's last two bytes are kept in OffsetCheck as read.
        Assert.Equal(New UShort() {20, 22, 24}, items.Select(Function(i) i.OffsetCheck))

        ' Ten of 14 bytes leave the block's payload and check missing, so TryRead returns False.
        Dim truncated = Block(&HBEEF0029, 0, {1, 2}, 24).Take(10).ToArray()
        Assert.False(TryReadBlocks(New HiddenItems(Encoding.Unicode), truncated))

        items = New HiddenItems(Encoding.Unicode)
        ' An unknown id ends reading without failing. TryRead still returns True and keeps only
        ' the block before it.
        Assert.True(TryReadBlocks(items, Block(&HBEEF0029, 0, {}, 24), Block(&HBEEF0099, 0, {}, 0)))
        Assert.Equal(HiddenItemId.Beef0029, Assert.Single(items).Id)
    End Sub

    <Fact>
    Public Sub KnownFolderGivesDisplayNames()
        Assert.Equal("Desktop", KnownFolder.GetDisplayName(New Guid("B4BFCC3A-DB2C-424C-B029-7FE99A87C641")))
        Assert.Equal("Downloads", KnownFolder.GetDisplayName(KnownFolder.Downloads))
        ' A GUID with no known name gets a fallback string built by the code, not an exception.
        Assert.Equal("qz(-1185108701)", KnownFolder.GetDisplayName(Guid.Empty))
    End Sub
End Class
