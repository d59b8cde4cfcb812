Option Explicit On
Option Infer Off

Imports ValteRix
Imports System.Buffer

Namespace Global.App.Utilities.Compression
''' <summary>
''' Decodes LZ4 block data from src into dst. The two public decoders share the same
''' token/literal/match loop and differ only in how many match bytes they copy per step (4 or 8).
''' Every helper below works on plain byte arrays with explicit indices, so no state survives
''' between calls.
''' </summary>
Public Class LZ4

    ''' <summary>
    ''' Indexed by the match distance after the first four match bytes have been copied one at a
    ''' time. Subtracting the entry from match widens a distance of 1, 2 or 3 to 4, 4 or 6, so the
    ''' next 4-byte block copy reads only bytes already written.
    ''' </summary>
    Private Shared ReadOnly dec32table As Int32() = {0, 3, 2, 3, 0, 0, 0, 0}
    ''' <summary>
    ''' Used only by the 64-bit decoder, after its second 4-byte copy. Subtracting the entry sets
    ''' match for the following 8-byte copies; for example, distance 3 ends at 9 and distance 1 at
    ''' 8.
    ''' </summary>
    Private Shared ReadOnly dec64table As Int32() = {0, 0, 0, -1, 0, 1, 2, 3}

    ''' <summary>
    ''' Returns the number of src bytes consumed, or that count negated when the stream is
    ''' malformed. dst_len must equal the exact decompressed size, because the loop exits only when
    ''' the final literals end exactly at dstOffset + dst_len.
    ''' </summary>
    Public Shared Function LZ4_uncompress_safe32(src() As Byte, dst() As Byte, ByVal srcOffset As Int32, ByVal dstOffset As Int32, ByVal dst_len As Int32) As Int32
        ' Local Variables
        Dim op, ip, match, cpy, length, readsize, dstEnd, oend, extra As Int32
        Dim token As Byte

        ip = srcOffset
        op = dstOffset
        ' oend (8 before the end) marks where a sequence must be the final literal-only one, and
        ' oendLast (5 before) is the furthest a match may end.
        dstEnd = op + dst_len
        Dim oendLast As Int32 = dstEnd - 5
        oend = dstEnd - 8
        Dim oendCopy As Int32 = dstEnd - 8

        Do While (True)

            ' Get the token and the literal length
            token = src(ip)
            ip += 1
            ' The high nibble is the literal count and the low nibble the match count. A 15 in
            ' either means extra bytes follow: each 255 adds 255 and the first smaller byte ends
            ' the run, so 15, 255, 10 gives 280.
            length = token >> 4
            If length = 15 Then
                extra = src(ip)
                ip += 1
                Do While extra = 255
                    length += 255
                    extra = src(ip)
                    ip += 1
                Loop
                length += extra
            End If

            ' Copy literals
            cpy = op + length

            ' If this is the last block
            If cpy > oend Then

                ' The literals must end exactly at the output end
                If cpy <> dstEnd Then
                    ' A negative result carries the src position reached when decoding stopped.
                    Return 0 - (ip - srcOffset)
                End If

                ' Final literals are copied straight to the output end, and no offset or match is
                ' read after them.
                Call memcpy(src, ip, dst, op, length)

                ' Move ip and exit
                ip += length
                Exit Do
            End If

            ' Copy all literals
            If op < cpy Then
                ' memmove may return something other than the copied count; a 5-byte copy leaves
                ' its counter at -1. Because ip and op move by the same amount, the subtraction
                ' below still puts ip at the literal end and op at cpy, whatever was returned.
                readsize = memmove(src, ip, dst, op, cpy)
                ip += readsize
                op += readsize
            End If

            ' Adjust the positions
            ip -= op - cpy
            op = cpy

            ' Get offset
            match = cpy - LZ4_read16(src, ip)
            ip += 2

            ' Security
            If match < dstOffset Then
                ' The offset is a little-endian 16-bit distance back from cpy. A match starting
                ' before dstOffset would read outside this call's output, so decoding stops.
                Return 0 - (ip - srcOffset)
            End If

            ' Get MatchLength
            length = token And 15
            If length = 15 Then
                ' Same 255-run extension as the literal length, read without a separate first-byte
                ' step.
                Do While (src(ip) = 255)
                    ip += 1
                    length += 255
                Loop
                length += src(ip)
                ip += 1
            End If

            ' Copy repeated sequence
            If op - match < 4 Then
                ' With a distance under 4, source and destination overlap, so the first four bytes
                ' are copied singly; distance 1 repeats one byte four times.
                dst(op + 0) = dst(match + 0)
                dst(op + 1) = dst(match + 1)
                dst(op + 2) = dst(match + 2)
                dst(op + 3) = dst(match + 3)
                op += 4
                match += 4
                ' With distance 1, op-match is still 1 here, the table gives 3 and the distance
                ' becomes 4, so LZ4_write32 copies the four bytes just written. op is not advanced
                ' after it, so the copy below starts at the same position.
                match -= dec32table(op - match)
                LZ4_write32(dst, match, op)
            Else
                LZ4_write32(dst, match, op)
                op += 4
                match += 4
            End If

            ' op is already 4 past the match start, so the match spans those 4 bytes plus length.
            cpy = op + length

            ' Partial block handling
            If cpy > oendCopy Then
                ' A match may not end within the last 5 output bytes, which the final literals
                ' occupy.
                If cpy > oendLast Then
                    Return 0 - (ip - srcOffset)
                End If

                ' Bulk-copy up to oend, then finish byte by byte so nothing is written past cpy.
                If op < oend Then
                    readsize = LZ4_wildCopy(dst, match, op, oend)
                    match += readsize
                    op += readsize
                End If

                Do While (op < cpy)
                    dst(op) = dst(match)
                    match += 1
                    op += 1
                Loop
                op = cpy
            Else
                If op < cpy Then
                    ' Far from the end, one LZ4_wildCopy covers the match; its result is ignored
                    ' because op is set to cpy.
                    LZ4_wildCopy(dst, match, op, cpy)
                End If
                op = cpy
            End If
        Loop

        ' End of decoding
        Return ip - srcOffset
    End Function

    ''' <summary>
    ''' Same format and results as LZ4_uncompress_safe32, but copies the first 8 match bytes per
    ''' sequence and keeps oendCopy 12 bytes before the end.
    ''' </summary>
    Public Shared Function LZ4_uncompress_safe64(src() As Byte, dst() As Byte, ByVal srcOffset As Int32, ByVal dstOffset As Int32, ByVal dst_len As Int32) As Int32
        ' Local Variables
        Dim op, ip, match, cpy, length, readsize, dstEnd, oend, extra As Int32
        Dim token As UInt32

        ip = srcOffset
        op = dstOffset
        dstEnd = op + dst_len
        Dim oendLast As Int32 = dstEnd - 5
        oend = dstEnd - 8
        Dim oendCopy As Int32 = dstEnd - 8 - 4

        Do While (True)

            ' Get the token and the literal length
            token = src(ip)
            ip += 1
            ' CByte keeps the nibble in byte range when taken from the 32-bit token.
            length = CByte(token >> 4)
            If length = 15 Then
                extra = src(ip)
                ip += 1
                Do While extra = 255
                    length += 255
                    extra = src(ip)
                    ip += 1
                Loop
                length += extra
            End If

            ' Copy literals
            cpy = op + length

            ' If this is the last block
            If cpy > oend Then

                ' The literals must end exactly at the output end
                If cpy <> dstEnd Then
                    Return 0 - (ip - srcOffset)
                End If

                Call memcpy(src, ip, dst, op, length)

                ' Move ip and exit
                ip += length
                Exit Do
            End If

            ' Copy all literals
            If op < cpy Then
                readsize = memmove(src, ip, dst, op, cpy)
                ip += readsize
                op += readsize
            End If

            ' Adjust the positions
            ip -= op - cpy
            op = cpy

            ' Get offset
            match = cpy - LZ4_read16(src, ip)
            ip += 2

            ' Security
            If match < dstOffset Then
                Return 0 - (ip - srcOffset)
            End If

            ' Get MatchLength
            length = CByte(token And 15UL)
            If length = 15 Then
                Do While (src(ip) = 255)
                    ip += 1
                    length += 255
                Loop
                length += src(ip)
                ip += 1
            End If

            ' Copy repeated sequence
            If op - match < 8 Then
                ' Taken from the original distance, before the dec32table adjustment below changes
                ' it.
                Dim dec64Offset As Int32 = dec64table(op - match)

                dst(op + 0) = dst(match + 0)
                dst(op + 1) = dst(match + 1)
                dst(op + 2) = dst(match + 2)
                dst(op + 3) = dst(match + 3)
                op += 4
                match += 4
                ' Distances 4 to 7 get 0 from dec32table, so the 4-byte copy uses the distance
                ' unchanged.
                match -= dec32table(op - match)
                LZ4_write32(dst, match, op)
                op += 4
                match -= dec64Offset
            Else
                LZ4_write64(dst, match, op)
                op += 8
                match += 8
            End If

            ' op already covers 8 match bytes. The -4 makes the total 4 + length, as in the 32-bit
            ' decoder; a nibble of 0 gives cpy = op - 4 and no further copy.
            cpy = op + length - 4

            ' Partial block handling
            If cpy > oendCopy Then
                If cpy > oendLast Then
                    Return 0 - (ip - srcOffset)
                End If

                If op < oend Then
                    readsize = LZ4_wildCopy(dst, match, op, oend)
                    match += readsize
                    op += readsize
                End If

                Do While (op < cpy)
                    dst(op) = dst(match)
                    match += 1
                    op += 1
                Loop
                op = cpy
            Else
                If op < cpy Then
                    LZ4_wildCopy(dst, match, op, cpy)
                End If
                op = cpy
            End If
        Loop

        ' End of decoding
        Return ip - srcOffset
    End Function

    ''' <summary>
    ''' Copies between arrays: 16 bytes or more go through Buffer.BlockCopy, and smaller counts are
    ''' unrolled in 8-, 4- then 1-byte steps.
    ''' </summary>
    Private Shared Sub memcpy(ByVal src() As Byte, ByVal srcIndex As Int32, ByVal dst() As Byte, ByVal dstIndex As Int32, ByVal length As Int32)
        If length >= 16 Then
            BlockCopy(src, srcIndex, dst, dstIndex, length)
            Exit Sub
        End If

        Do While (length >= 8)
            dst(dstIndex) = src(srcIndex)
            dst(dstIndex + 1) = src(srcIndex + 1)
            dst(dstIndex + 2) = src(srcIndex + 2)
            dst(dstIndex + 3) = src(srcIndex + 3)
            dst(dstIndex + 4) = src(srcIndex + 4)
            dst(dstIndex + 5) = src(srcIndex + 5)
            dst(dstIndex + 6) = src(srcIndex + 6)
            dst(dstIndex + 7) = src(srcIndex + 7)
            length -= 8
            srcIndex += 8
            dstIndex += 8
        Loop

        Do While (length >= 4)
            dst(dstIndex) = src(srcIndex)
            dst(dstIndex + 1) = src(srcIndex + 1)
            dst(dstIndex + 2) = src(srcIndex + 2)
            dst(dstIndex + 3) = src(srcIndex + 3)
            length -= 4
            srcIndex += 4
            dstIndex += 4
        Loop

        Do While (length > 0)
            dst(dstIndex) = src(srcIndex)
            srcIndex += 1
            dstIndex += 1
            length -= 1
        Loop
    End Sub

    ''' <summary>
    ''' Four-byte copy inside one buffer; the decoders call it only after short distances have been
    ''' widened through dec32table.
    ''' </summary>
    Private Shared Sub LZ4_write32(ByVal buffer() As Byte, ByVal srcIndex As Int32, ByVal dstIndex As Int32)
        buffer(dstIndex + 3) = buffer(srcIndex + 3)
        buffer(dstIndex + 2) = buffer(srcIndex + 2)
        buffer(dstIndex + 1) = buffer(srcIndex + 1)
        buffer(dstIndex) = buffer(srcIndex)
    End Sub

    ''' <summary>
    ''' Eight-byte copy, called only when the distance is at least 8.
    ''' </summary>
    Private Shared Sub LZ4_write64(ByVal buffer() As Byte, ByVal srcIndex As Int32, ByVal dstIndex As Int32)
        buffer(dstIndex + 7) = buffer(srcIndex + 7)
        buffer(dstIndex + 6) = buffer(srcIndex + 6)
        buffer(dstIndex + 5) = buffer(srcIndex + 5)
        buffer(dstIndex + 4) = buffer(srcIndex + 4)
        buffer(dstIndex + 3) = buffer(srcIndex + 3)
        buffer(dstIndex + 2) = buffer(srcIndex + 2)
        buffer(dstIndex + 1) = buffer(srcIndex + 1)
        buffer(dstIndex) = buffer(srcIndex)
    End Sub

    ''' <summary>
    ''' Little-endian, so bytes 16, 2 give 16 + 2*256 = 528.
    ''' </summary>
    Private Shared Function LZ4_read16(ByVal buffer() As Byte, ByVal index As Int32) As UShort
        Return CUShort(buffer(index) Or CInt(buffer(index + 1)) << 8)
    End Function

    ''' <summary>
    ''' Copies dstEnd - dstIndex bytes forward within one buffer, so an overlapping source repeats
    ''' its pattern. Returns that full count.
    ''' </summary>
    Private Shared Function LZ4_wildCopy(ByVal buffer() As Byte, ByVal srcIndex As Int32, ByVal dstIndex As Int32, ByVal dstEnd As Int32) As Int32
        Dim offset As Int32 = dstIndex - srcIndex
        Dim length As Int32 = dstEnd - dstIndex
        Dim remaining As Int32 = length

        ' Fastpath
        If offset >= 16 Then
            ' The regions don't overlap, so one BlockCopy is enough.
            If offset >= length Then
                BlockCopy(buffer, srcIndex, buffer, dstIndex, length)
                Return length
            End If

            ' Chunks of exactly offset bytes never overlap, and each reads only bytes already
            ' final. For offset 20 and length 50, this copies 20 and 20, leaving 10 for the loops
            ' below.
            Do
                BlockCopy(buffer, srcIndex, buffer, dstIndex, offset)
                srcIndex += offset
                dstIndex += offset
                remaining -= offset
            Loop While remaining >= offset
        End If

        ' Forward assignments handle any remaining overlap, since each reads a byte already
        ' written.
        Do While (remaining >= 4)
            buffer(dstIndex) = buffer(srcIndex)
            buffer(dstIndex + 1) = buffer(srcIndex + 1)
            buffer(dstIndex + 2) = buffer(srcIndex + 2)
            buffer(dstIndex + 3) = buffer(srcIndex + 3)
            dstIndex += 4
            srcIndex += 4
            remaining -= 4
        Loop

        Do While (remaining > 0)
            buffer(dstIndex) = buffer(srcIndex)
            srcIndex += 1
            dstIndex += 1
            remaining -= 1
        Loop

        Return length
    End Function

    ''' <summary>
    ''' Copies dstEnd - dstIndex bytes from one array into another.
    ''' </summary>
    Private Shared Function memmove(ByVal src() As Byte, ByVal srcIndex As Int32, ByVal dst() As Byte, ByVal dstIndex As Int32, ByVal dstEnd As Int32) As Int32
        Dim length As Int32 = dstEnd - dstIndex
        If length >= 16 Then
            ' Fastpath
            BlockCopy(src, srcIndex, dst, dstIndex, length)
        Else
            Do While (length >= 4)
                dst(dstIndex) = src(srcIndex)
                dst(dstIndex + 1) = src(srcIndex + 1)
                dst(dstIndex + 2) = src(srcIndex + 2)
                dst(dstIndex + 3) = src(srcIndex + 3)
                length -= 4
                srcIndex += 4
                dstIndex += 4
            Loop

            ' Fallback
            Dim more As Boolean = length > 0
            length -= 1
            Do While more
                dst(dstIndex) = src(srcIndex)
                srcIndex += 1
                dstIndex += 1
                more = length > 0
                length -= 1
            Loop
        End If

        ' Returns the full length on the fast path. On the short path the counter has run down (5
        ' leaves -1), and the caller's ip/op correction absorbs this.
        Return length
    End Function

End Class
End Namespace
