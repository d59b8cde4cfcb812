Imports System.IO

Namespace DiscUtils
''' <summary>
''' Shared helpers for decoding little-endian fields, rounding sizes up and reading whole ranges
''' from an IBuffer.
''' </summary>
Public Class Utilities

    Public Shared Function BytesToString(data As Byte(), offset As Integer, count As Integer) As String
        Dim charData As Char() = New Char(count - 1) {}
        For i As Integer = 0 To count - 1
            ' Each byte becomes the character with the same code, from 0 to 255, with no text
            ' decoding applied.
            charData(i) = Convert.ToChar(data(i + offset))
        Next
        Return New String(charData)
    End Function

    Public Shared Function Ceil(numerator As Integer, denominator As Integer) As Integer
        ' Integer division truncates, so adding denominator - 1 first rounds up for non-negative
        ' numerators. For example, Ceil(10, 4) = (10 + 3) \ 4 = 3.
        Return (numerator + (denominator - 1)) \ denominator
    End Function

    Public Shared Function Ceil(numerator As Long, denominator As Long) As Long
        Return (numerator + (denominator - 1)) \ denominator
    End Function

    Public Shared Function Log2(val As Integer) As Integer
        If val = 0 Then
            Throw New ArgumentException("Log(0) is undefined", "val")
        End If

        Dim result As Integer = 0
        ' The loop shifts out trailing zero bits and counts them, and the number is a power of two
        ' only if 1 is then left. For 8, three shifts leave 1 and the result is 3; for 12, two
        ' shifts leave 3 and the call throws.
        While (val And 1) <> 1
            val >>= 1
            result += 1
        End While

        If val = 1 Then
            Return result
        End If

        Throw New ArgumentException("Argument is not power of two", "val")
    End Function

    Public Shared Function ReadAll(buffer As IBuffer) As Byte()
        ' This reads the whole buffer from position 0. CInt raises OverflowException if the
        ' capacity exceeds the range of Integer.
        Return ReadFully(buffer, 0, CInt(buffer.Capacity))
    End Function

    Public Shared Function ReadDateTime(buffer As Byte(), offset As Integer) As Date
        ' The eight bytes at offset are read as one 64-bit little-endian value and handed to
        ' DateConverter.FromFiletime.
        Return DateConverter.FromFiletime(ToInt64LittleEndian(buffer, offset))
    End Function

    Public Shared Function ReadFully(buffer As IBuffer, pos As Long, count As Integer) As Byte()
        Dim result As Byte() = New Byte(count - 1) {}
        Dim numRead As Integer = ReadFully(buffer, pos, result, 0, count)
        ' A short read throws IOException instead of returning a partly filled array.
        If numRead = count Then
            Return result
        End If
        Throw New IOException("Attempt to read: " & count & " bytes, but only got: ")
    End Function

    Public Shared Function ReadFully(buffer As IBuffer, pos As Long, data As Byte(), offset As Integer, length As Integer) As Integer
        Dim total As Integer = 0
        ' A single Read may return fewer bytes than asked for, so reads repeat from the advanced
        ' position. The loop stops when a read returns 0 or when length bytes have arrived, and
        ' the total returned can be less than length.
        Dim numRead As Integer = buffer.Read(pos, data, offset, length)
        While numRead > 0
            total += numRead

            If total = length Then
                Exit While
            End If

            numRead = buffer.Read(pos + total, data, offset + total, length - total)
        End While

        Return total
    End Function

    Public Shared Function RoundUp(value As Long, unit As Long) As Long
        ' The value is rounded up to the next multiple of unit, so RoundUp(10, 4) = ((10 + 3) \ 4)
        ' * 4 = 12.
        Return ((value + (unit - 1)) \ unit) * unit
    End Function

    Public Shared Function RoundUp(value As Integer, unit As Integer) As Integer
        Return ((value + (unit - 1)) \ unit) * unit
    End Function

    Public Shared Function ToGuidLittleEndian(buffer As Byte(), offset As Integer) As System.Guid
        Dim bytes As Byte() = New Byte(15) {}
        Array.Copy(buffer, offset, bytes, 0, 16)
        ' The Guid(Byte()) constructor reads its first three fields as little-endian, so the 16
        ' bytes are copied as they are.
        Return New System.Guid(bytes)
    End Function

    Public Shared Function ToInt32LittleEndian(buffer As Byte(), offset As Integer) As Integer
        Return CInt(ToUInt32LittleEndian(buffer, offset))
    End Function

    Public Shared Function ToInt64LittleEndian(buffer As Byte(), offset As Integer) As Long
        Return CLng(ToUInt64LittleEndian(buffer, offset))
    End Function

    Public Shared Function ToUInt16LittleEndian(buffer As Byte(), offset As Integer) As UInt16
        Return CUShort((CInt(buffer(offset + 1)) << 8) And &HFF00 Or buffer(offset + 0) And &HFF)
    End Function

    Public Shared Function ToUInt32LittleEndian(buffer As Byte(), offset As Integer) As UInt32
        ' Byte 0 is the least significant. Byte 3 is shifted in a Long so the top bit cannot
        ' overflow an Integer. For example, the bytes 78 56 34 12 give &H12345678.
        Return CUInt(((CLng(buffer(offset + 3)) << 24) And 4278190080UI) Or ((CInt(buffer(offset + 2)) << 16) And &HFF0000) Or ((CInt(buffer(offset + 1)) << 8) And &HFF00) Or (buffer(offset + 0) And &HFF))
    End Function

    Public Shared Sub WriteBytesLittleEndian(val As UInt16, buffer As Byte(), offset As Integer)
        buffer(offset) = CByte(val And &HFF)
        ' The low byte is stored first to give little-endian order.
        buffer(offset + 1) = CByte((val >> 8) And &HFF)
    End Sub

    Public Shared Function ToUInt64LittleEndian(buffer As Byte(), offset As Integer) As UInt64
        ' The high 32 bits come from offset + 4 and the low 32 bits from offset.
        Return (CULng(ToUInt32LittleEndian(buffer, offset + 4)) << 32) Or ToUInt32LittleEndian(buffer, offset + 0)
    End Function

    Public Shared Function FormatVolumeSerial(value As UInt32) As String
        ' The two 16-bit halves are printed as four hex digits each, so &H1234ABCD becomes
        ' "1234-ABCD".
        Dim topHalf As UInt32 = (value And &HFFFF0000UI) >> 16
        Dim bottomHalf As UInt32 = value And 65535UI
        Return String.Format("{0:X4}-{1:X4}", topHalf, bottomHalf)
    End Function
End Class
End Namespace
