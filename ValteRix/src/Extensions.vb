Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' Extension methods on byte arrays, readers, strings and sizes that the library's readers use.
''' </summary>
Public Module Extensions

    ''' <summary>
    ''' The encoding of a code page. The ANSI code pages (1252 and the others) are made known to
    ''' Encoding.GetEncoding on the first call.
    ''' </summary>
    Friend Function GetCodePageEncoding(ByVal codePage As Integer) As Encoding
        Static registered As Boolean = RegisterCodePages()
        Return Encoding.GetEncoding(codePage)
    End Function

    Private Function RegisterCodePages() As Boolean
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Return True
    End Function

    <Extension()>
    Public Function IsNullOrEmpty(ByVal data As Byte()) As Boolean
        Return data Is Nothing OrElse data.Length = 0
    End Function

    <Extension()>
    Public Function ToMemoryStream(ByVal data As Byte()) As MemoryStream
        Return New MemoryStream(data, False)
    End Function

    <Extension()>
    Public Function ContainsOnlyNullBytes(ByVal data As Byte()) As Boolean
        Return Array.TrueForAll(data, Function(b) b = 0)
    End Function

    <Extension()>
    Public Sub Skip(ByVal reader As BinaryReader, ByVal count As Integer)
        reader.BaseStream.Seek(count, SeekOrigin.Current)
    End Sub

    ''' <summary>
    ''' True when at least count bytes remain in the reader's stream.
    ''' </summary>
    <Extension()>
    Public Function CanRead(ByVal reader As BinaryReader, ByVal count As Long) As Boolean
        Return reader.BaseStream.Length - reader.BaseStream.Position >= count
    End Function

    <Extension()>
    Public Function ReadToEnd(ByVal reader As BinaryReader) As Byte()
        Return reader.ReadBytes(CInt(reader.BaseStream.Length - reader.BaseStream.Position))
    End Function

    ''' <summary>
    ''' Decodes byteCount bytes with the code page; nulls are kept.
    ''' </summary>
    <Extension()>
    Public Function ReadAnsiString(ByVal reader As BinaryReader, ByVal byteCount As Integer, ByVal codePage As Integer) As String
        Return GetCodePageEncoding(codePage).GetString(reader.ReadBytes(byteCount))
    End Function

    <Extension()>
    Public Function ReadUnicodeString(ByVal reader As BinaryReader, ByVal byteCount As Integer) As String
        Return Encoding.Unicode.GetString(reader.ReadBytes(byteCount))
    End Function

    ''' <summary>
    ''' Reads bytes up to and including a null (or to the end) and decodes them with the code page.
    ''' </summary>
    <Extension()>
    Public Function ReadNullTerminatedAnsiString(ByVal reader As BinaryReader, ByVal codePage As Integer) As String
        Dim bytes As New List(Of Byte)
        While reader.CanRead(1)
            Dim b As Byte = reader.ReadByte()
            If b = 0 Then Exit While
            bytes.Add(b)
        End While
        Return GetCodePageEncoding(codePage).GetString(bytes.ToArray())
    End Function

    ''' <summary>
    ''' Reads UTF-16 characters up to and including a null (or to the end).
    ''' </summary>
    <Extension()>
    Public Function ReadNullTerminatedUnicodeString(ByVal reader As BinaryReader) As String
        Dim text As New StringBuilder()
        While reader.CanRead(2)
            Dim c As Char = ChrW(reader.ReadUInt16())
            If c = ControlChars.NullChar Then Exit While
            text.Append(c)
        End While
        Return text.ToString()
    End Function

    <Extension()>
    Public Function Truncate(ByVal value As String, ByVal length As Integer) As String
        Return If(value.Length > length, value.Substring(0, length), value)
    End Function

    ''' <summary>
    ''' A size in binary units named by BinaryPrefix, for example "5.5 Kilobyte".
    ''' </summary>
    <Extension()>
    Public Function ToFormattedString(ByVal size As Long) As String
        Dim value As Double = size
        Dim prefix As BinaryPrefix = BinaryPrefix.Byte
        While value >= 1024 AndAlso prefix < BinaryPrefix.Petabyte
            value /= 1024
            prefix += 1
        End While
        Return value.ToString("0.##", Globalization.CultureInfo.InvariantCulture) & " " & prefix.ToString()
    End Function
End Module
