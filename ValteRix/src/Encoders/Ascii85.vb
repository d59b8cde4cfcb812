Namespace Encoders
Partial Public Class Ascii85
    ''' <summary>
    ''' This holds 85 to the powers 4, 3, 2, 1 and 0. Decode uses it as the weight of each digit in
    ''' a five-character group, with the first character the most significant, and also to round up
    ''' a short final group.
    ''' </summary>
    Private ReadOnly charsPerLine As Integer = 75

    Private ReadOnly decodeBuffer As Byte()
    Private ReadOnly encodeBuffer As Byte()
    ''' <summary>
    ''' The tuple holds the group being built. It is instance state shared by Encode, Decode and the
    ''' tuple helpers, so two calls running at once on one instance would overwrite each other's
    ''' tuple.
    ''' </summary>
    Private tuple As UInteger = 0
    Private linePos As Integer = 0
    Private ReadOnly zChar As Char = "z"c
    Private ReadOnly pow85 As UInteger() = {52200625UI, 614125UI, 7225UI, 85UI, 1UI}

    Public Sub New()
        decodeBuffer = New [Byte](3) {}
        encodeBuffer = New [Byte](4) {}
    End Sub

    Public Property EnforceMarks As Boolean = True

    Public Function Decode(s As String) As String
        ' Reset runs first so that nothing left in tuple or the buffers from an earlier call leaks
        ' into this one.
        Reset()
        If EnforceMarks Then
            ' When EnforceMarks is on, a missing "<~" or "~>" throws, and both marks are stripped
            ' before decoding.
            If Not s.StartsWith("<~") OrElse Not s.EndsWith("~>") Then
                Throw New FormatException([String].Format("Ascii85 encoded data should begin with {0} and end with {1}", "<~", "~>"))
            End If
            If s.StartsWith("<~") Then
                s = s.Substring(2)
            End If
            If s.EndsWith("~>") Then
                s = s.Substring(0, s.Length - 2)
            End If
        End If

        Using stream = New IO.MemoryStream()
            Dim count As Integer = 0
            Dim processChar As Boolean = False
            Dim i As Integer = 0
            While i < s.Length
                Dim c = s(i)
                Select Case c
                    ' A 'z' stands for four zero bytes and is accepted only between groups, that
                    ' is, when count is 0.
                    Case zChar
                        If count <> 0 Then
                            Throw New FormatException("The character 'z' is invalid inside an Ascii85 block.")
                        End If
                        decodeBuffer(0) = 0
                        decodeBuffer(1) = 0
                        decodeBuffer(2) = 0
                        decodeBuffer(3) = 0
                        stream.Write(decodeBuffer, 0, decodeBuffer.Length)
                        processChar = False
                    Case ControlChars.Lf, ControlChars.Cr, ControlChars.Tab, ControlChars.NullChar, ControlChars.FormFeed, ControlChars.Back
                        ' Ignore whitespace.
                        processChar = False
                    Case Else
                        ' Any other character must lie in the range '!' to 'u'. A plain space is
                        ' not in the ignore list and falls below '!', so it throws.
                        If c < "!"c OrElse c > "u"c Then
                            Throw New FormatException([String].Format("The character '{0}' is invalid in ASCII85.", c))
                        End If
                        processChar = True
                End Select

                If processChar Then
                    ' Each digit is the character code minus 33, weighted by its place in the
                    ' group.
                    tuple += CUInt((Asc(c) - 33) * pow85(count))
                    count += 1
                    If count = encodeBuffer.Length Then
                        DecodeTuple()
                        stream.Write(decodeBuffer, 0, decodeBuffer.Length)
                        tuple = 0
                        count = 0
                    End If
                End If
                i += 1
            End While

            If count <> 0 Then
                ' One leftover character cannot carry a whole byte, so it is rejected.
                If count = 1 Then
                    Throw New FormatException("The last block of ASCII85 data cannot be a single byte.")
                End If
                count -= 1

                ' With n characters left over, pow85(n - 1) equals 85^(5 - n). That is the value
                ' of padding the missing digits with the top digit, 84, plus one. After that, n -
                ' 1 bytes are written, so two leftover characters give one byte.
                tuple += pow85(count)
                DecodeTuple(count)
                For i = 0 To count - 1
                    stream.WriteByte(decodeBuffer(i))
                Next
            End If

            ' The decoded bytes are returned as UTF-8 text, not as raw bytes.
            Return Text.Encoding.UTF8.GetString(stream.ToArray)
        End Using
    End Function

    Public Function Encode(ba As Byte()) As String
        Reset()
        ' The capacity is estimated at five characters for every four input bytes.
        Dim sb As New Text.StringBuilder(CInt(ba.Length * (CDbl(encodeBuffer.Length) / CDbl(decodeBuffer.Length))))
        linePos = 0
        If EnforceMarks Then
            AppendString(sb, "<~")
        End If

        Dim count As Integer = 0
        tuple = 0
        For Each b In ba
            ' The fourth byte fills the low 8 bits and completes the group. A group whose value is
            ' all zero is written as the single character 'z'.
            If count >= decodeBuffer.Length - 1 Then
                tuple = tuple Or b
                If tuple = 0 Then
                    AppendChar(sb, zChar)
                Else
                    EncodeTuple(sb)
                End If
                tuple = 0
                count = 0
            Else
                ' The first three bytes of a group go in from the high bits down, at shifts of 24,
                ' 16 and 8.
                tuple = tuple Or (CUInt(b) << (24 - count * 8))
                count += 1
            End If
        Next

        If count > 0 Then
            ' A partial group of count bytes is written as count + 1 characters, for example 2
            ' bytes as 3 characters.
            EncodeTuple(count + 1, sb)
        End If
        If EnforceMarks Then
            AppendString(sb, "~>")
        End If

        Return sb.ToString()
    End Function

    Private Sub Reset()
        Array.Clear(encodeBuffer, 0, encodeBuffer.Length)
        Array.Clear(decodeBuffer, 0, decodeBuffer.Length)
        tuple = 0
        linePos = 0
    End Sub

    Private Sub EncodeTuple(sb As Text.StringBuilder)
        EncodeTuple(encodeBuffer.Length, sb)
    End Sub

    Private Sub EncodeTuple(count As Integer, sb As Text.StringBuilder)
        For i As Integer = encodeBuffer.Length - 1 To 0 Step -1
            ' The five base-85 digits are produced from the least significant end and stored from
            ' the back, each offset by 33. Dividing down leaves tuple at 0.
            encodeBuffer(i) = CByte(CULng(tuple) Mod 85UL + 33UL)
            tuple = CUInt(CULng(tuple) \ 85UL)
        Next

        For i As Integer = 0 To count - 1
            AppendChar(sb, Chr(encodeBuffer(i)))
        Next
    End Sub

    Private Sub DecodeTuple()
        DecodeTuple(decodeBuffer.Length)
    End Sub

    Private Sub DecodeTuple(count As Integer)
        For i As Integer = 0 To count - 1
            ' Bytes are taken from the most significant end, so byte i comes from a shift of 24 -
            ' i * 8.
            decodeBuffer(i) = CByte((tuple >> (24 - i * 8)) And 255UL)
        Next
    End Sub
End Class
End Namespace
