Imports System.IO
Imports System.Text
Imports ValteRix.Serialization.PropertyStore
Imports Xunit

''' <summary>
''' Builds serialized property stores byte by byte and checks the values and errors
''' SerializedPropertyStore and TypedPropertyValue give.
''' </summary>
Public Class PropertyStoreTests
    ' Builds bytes with a BinaryWriter; UInt16/Int16/Int32/UInt32/Int64/UInt64/Byte() are written as is.
    Private Shared Function Bytes(ParamArray parts As Object()) As Byte()
        Using ms As New MemoryStream(), bw As New BinaryWriter(ms)
            For Each p As Object In parts
                ' p is typed Object, so the Write overload is chosen at run time from each value's
                ' type. A plain integer literal such as 7 is therefore written as 4 bytes.
                bw.Write(p)
            Next
            Return ms.ToArray()
        End Using
    End Function

    Private Shared Function Padded(data As Byte()) As Byte()
        ' The padding reaches the next multiple of 4: 10 bytes gets (4 − 2) Mod 4 = 2 zeros. At 8
        ' bytes the result is 0, so the array bound is −1 and no bytes are added.
        Return data.Concat(New Byte((4 - data.Length Mod 4) Mod 4 - 1) {}).ToArray()
    End Function

    Private Shared Function Lpwstr(text As String) As Byte()
        ' The layout is the VT type, 2 zero bytes, the character count including the null as an
        ' Int32, then the padded UTF-16 text. "report.docx" gives 12 characters, 24 bytes.
        Return Bytes(CUShort(VarEnum.VT_LPWSTR), 0US, text.Length + 1, Padded(Encoding.Unicode.GetBytes(text & ChrW(0))))
    End Function

    Private Shared Function NumericValue(id As Int32, typed As Byte()) As Byte()
        ' The 9 counts the 4-byte size itself, the 4-byte id and the reserved byte.
        Return Bytes(9 + typed.Length, id, CByte(0), typed)
    End Function

    Private Shared Function NamedValue(name As String, typed As Byte()) As Byte()
        Dim nameBytes As Byte() = Encoding.Unicode.GetBytes(name & ChrW(0))
        ' The name length is in bytes including the null: "Author" becomes 14.
        Return Bytes(9 + nameBytes.Length + typed.Length, nameBytes.Length, CByte(0), nameBytes, typed)
    End Function

    Private Shared Function Storage(formatId As String, ParamArray values As Byte()()) As Byte()
        ' Four zero bytes follow the values as a size-0 entry that ends the storage.
        Dim body As Byte() = values.SelectMany(Function(v) v).Concat(New Byte(3) {}).ToArray()
        ' The 24 counts the size field, the 4-byte version value and the 16-byte format id.
        Return Bytes(24 + body.Length, &H53505331, New Guid(formatId).ToByteArray(), body)
    End Function

    Private Shared Function ReadTyped(data As Byte()) As TypedPropertyValue
        Dim value As New TypedPropertyValue(1252)
        ' TryRead returning False is turned into Nothing, so the tests can assert a rejection with
        ' Assert.Null.
        Return If(value.TryRead(New BinaryReader(New MemoryStream(data))), value, Nothing)
    End Function

    <Fact>
    Public Sub ReadsEveryStorageAndValueOfAStoreAmidOtherBytes()
        Dim storages As Byte() = Storage("B725F130-47EF-101A-A5F1-02608C9EEBAC",
                NumericValue(10, Lpwstr("report.docx")),
                NumericValue(12, Bytes(CUShort(VarEnum.VT_UI8), 0US, 4096UL)),
                NumericValue(14, Bytes(CUShort(VarEnum.VT_FILETIME), 0US, 132223104000000000L))).Concat(
            Storage("D5CDD505-2E9C-101B-9397-08002B2CF9AE",
                NamedValue("Author", Lpwstr("Ann")),
                NamedValue("Pages", Bytes(CUShort(VarEnum.VT_I4), 0US, 7)))).Concat(New Byte(3) {}).ToArray()
        ' The store's size is written after 3 unrelated bytes, and 5 more follow it. storages
        ' already ends with its own 4-byte zero terminator.
        Dim data As Byte() = Bytes(New Byte() {1, 2, 3}, storages.Length, storages, New Byte() {9, 9, 9, 9, 9})
        Dim reader As New BinaryReader(New MemoryStream(data))
        reader.BaseStream.Position = 3

        Dim store As New SerializedPropertyStore(reader, 1252)

        Assert.False(store.IsError)
        ' The reader must stop at 3 + 4 + storages.Length, having consumed exactly the declared
        ' store and none of the trailing bytes.
        Assert.Equal(7 + storages.Length, reader.BaseStream.Position)
        Assert.Equal(2, store.PropertyStorage.Count)
        ' The first storage reads back with numeric ids and the second with string names, each in
        ' the order written.
        Dim numeric As List(Of SerializedPropertyValue) = store.PropertyStorage(0).Properties
        Assert.Equal({10UI, 12UI, 14UI}, numeric.Select(Function(p) p.Id))
        Assert.All(numeric, Sub(p) Assert.Equal(PropertyKeyType.Numeric, p.KeyType))
        Assert.Equal({VarEnum.VT_LPWSTR, VarEnum.VT_UI8, VarEnum.VT_FILETIME}, numeric.Select(Function(p) p.TypedProperty.Type))
        Assert.Equal("report.docx", CStr(numeric(0).TypedProperty.Value))
        Assert.Equal(4096UL, numeric(1).TypedProperty.Value)
        Assert.Equal(New DateTime(2020, 1, 1, 0, 0, 0, DateTimeKind.Utc), numeric(2).TypedProperty.Value)
        Dim named As List(Of SerializedPropertyValue) = store.PropertyStorage(1).Properties
        Assert.Equal({"Author", "Pages"}, named.Select(Function(p) p.Name))
        Assert.All(named, Sub(p) Assert.Equal(PropertyKeyType.String, p.KeyType))
        Assert.Equal({VarEnum.VT_LPWSTR, VarEnum.VT_I4}, named.Select(Function(p) p.TypedProperty.Type))
        Assert.Equal("Ann", CStr(named(0).TypedProperty.Value))
        Assert.Equal(7, named(1).TypedProperty.Value)
    End Sub

    <Fact>
    Public Sub StoreShorterThanMinimumSetsIsError()
        ' The first four bytes give a declared size of zero, so the store is flagged as an error
        ' and no storage is kept.
        Dim store As New SerializedPropertyStore(New BinaryReader(New MemoryStream(New Byte(40) {})), 1252)
        Assert.True(store.IsError)
        Assert.Empty(store.PropertyStorage)
    End Sub

    <Fact>
    Public Sub TryReadRejectsInvalidBoolAndNonZeroPads()
        Dim bool As UShort = CUShort(VarEnum.VT_BOOL)
        ' A BOOL must be −1 (True) or 0 (False) with zero padding. Any other value, nonzero
        ' padding after the value or nonzero padding after the type makes TryRead fail.
        Assert.Equal(True, ReadTyped(Bytes(bool, 0US, -1S, 0S)).Value)
        Assert.Equal(False, ReadTyped(Bytes(bool, 0US, 0S, 0S)).Value)
        Assert.Null(ReadTyped(Bytes(bool, 0US, 1S, 0S)))
        Assert.Null(ReadTyped(Bytes(bool, 0US, -1S, 1S)))
        Assert.Null(ReadTyped(Bytes(CUShort(VarEnum.VT_I4), 1US, 5)))
        Assert.Null(ReadTyped(Bytes(CUShort(VarEnum.VT_I2), 0US, 5S, 1S)))
    End Sub

    <Fact>
    Public Sub CurrencyAndDecimalKeepTheirScale()
        ' A currency value is an Int64 scaled by 10000: 123456 / 10000 = 12.3456.
        Assert.Equal(12.3456D, ReadTyped(Bytes(CUShort(VarEnum.VT_CY), 0US, 123456L)).Value)
        ' Reserved, scale 2, sign negative, Hi32 0, Lo64 12345.
        Assert.Equal(-123.45D, ReadTyped(Bytes(CUShort(VarEnum.VT_DECIMAL), 0US, 0US, CByte(2), CByte(&H80), 0, 12345L)).Value)
    End Sub

    <Fact>
    Public Sub LpstrDecodesWithCodePage1252()
        ' The count of 5 includes the null. Under code page 1252, E9 is é, and the bytes are
        ' padded to 8.
        Dim typed As TypedPropertyValue = ReadTyped(Bytes(CUShort(VarEnum.VT_LPSTR), 0US, 5, New Byte() {&H63, &H61, &H66, &HE9, 0, 0, 0, 0}))
        Assert.Equal("café", CStr(typed.Value))
    End Sub

    <Fact>
    Public Sub StreamValueExposesItsData()
        ' The VT_STREAM value is a 4-byte name size with "s" and its null, then a 4-byte data size
        ' and 4 data bytes. The trailing 99 is not part of the data read back.
        Dim typed As TypedPropertyValue = ReadTyped(Bytes(CUShort(VarEnum.VT_STREAM), 0US, 4, Encoding.Unicode.GetBytes("s" & ChrW(0)), 4, New Byte() {10, 20, 30, 40}, 99))
        Dim stream As VtStream = Assert.IsType(Of VtStream)(typed.Value)
        Assert.Equal("s", stream.Name)
        Dim read As New MemoryStream()
        stream.DataStream.CopyTo(read)
        Assert.Equal(New Byte() {10, 20, 30, 40}, read.ToArray())
    End Sub
End Class
