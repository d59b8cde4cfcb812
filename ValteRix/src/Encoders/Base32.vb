Namespace Encoders
Public NotInheritable Class Base32
    Public Shared Function Encode(data As Byte()) As String

        If data Is Nothing Then
            Throw New ArgumentNullException("data")
        End If

        If data.Length = 0 Then
            Return String.Empty
        End If

        Dim result As Char() = New Char(Decimal.ToInt32(Decimal.Ceiling(data.Length / 5) * 8) - 1) {}
        Dim resultIndex As Int32 = 0
        Dim currentVal As Byte = 0
        Dim bitsRemaining As Byte = 5
        For Each dataByte As Byte In data
            currentVal = CByte(currentVal Or (CInt(dataByte) >> (8 - bitsRemaining)))
            result(resultIndex) = Constants.Alphabet(currentVal)
            resultIndex += 1
            If bitsRemaining < 3 Then
                currentVal = CByte((dataByte >> (3 - bitsRemaining)) And (31))
                result(resultIndex) = Constants.Alphabet(currentVal)
                resultIndex += 1
                bitsRemaining = CByte(bitsRemaining + 5)
            End If
            bitsRemaining = CByte(bitsRemaining - 3)
            currentVal = CByte((dataByte << bitsRemaining) And 31)
        Next

        If resultIndex <> result.Length Then
            result(resultIndex) = Constants.Alphabet(currentVal)
            resultIndex += 1
        End If
        While resultIndex < result.Length
            result(resultIndex) = "="c
            resultIndex += 1
        End While

        Return New String(result)
    End Function

    Public Shared Function Decode(input As String) As Byte()
        ' handle degenerate case
        If input Is Nothing Then
            Throw New ArgumentNullException("input")
        End If
        ' special case for 0 byte input
        If String.IsNullOrEmpty(input) Then
            Return New Byte(-1) {}
        End If

        Dim charArray As Char() = input.TrimEnd("="c).ToUpperInvariant().ToCharArray()
        If charArray.Any(Function(c) Constants.Alphabet.IndexOf(c) = -1) Then
            Throw New ArgumentException("Input string has invalid Base32 characters.")
        End If

        Dim result As Byte() = New Byte(charArray.Length * 5 \ 8 - 1) {}
        Dim resultIndex As Int32 = 0
        Dim currentValue As Byte = 0

        Dim haveBase5Bits As Byte = 8
        For Each base32Char In charArray
            Dim val As Int32 = Constants.Alphabet.IndexOf(base32Char)

            Dim src As Int32
            If haveBase5Bits > 5 Then
                ' we take 5 bits and shift them left by the difference from 5 to the number we have
                ' this puts them in the leftmost 5 bits of the current result value
                src = val << (haveBase5Bits - 5)
                currentValue = CByte(currentValue Or src)
                haveBase5Bits = CByte(haveBase5Bits - 5)
            Else
                ' we take 5 - r bits and shift them right to put them in the rightmost place of currentvalue
                ' also included is all the bits in currentvalue
                src = val >> (5 - haveBase5Bits)
                ' this fills any remaining bits with the 5 - haveBaseBits number of bits
                currentValue = CByte(currentValue Or src)

                result(resultIndex) = currentValue
                resultIndex += 1
                ' overflow the remaining bits into the current value
                currentValue = CByte((val << (3 + haveBase5Bits)) And &HFF)
                haveBase5Bits = CByte(haveBase5Bits + 3)
            End If
        Next
        Return result
    End Function
End Class
End Namespace
