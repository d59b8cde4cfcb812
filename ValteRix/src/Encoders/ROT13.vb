Imports System.Text

Namespace Encoders
Public Class ROT13

    Public Shared Function Encode(data As String) As String

        ' A null or empty string gives an empty result.
        If String.IsNullOrEmpty(data) Then Return String.Empty

        ' Encoding.ASCII turns non-ASCII characters into '?', so those characters do not survive
        ' the round trip.
        Dim rawBytes() As Byte = Encoding.ASCII.GetBytes(data)
        Dim totalBytes As Integer = rawBytes.Length - 1
        Dim ROT13Bytes(totalBytes) As Byte

        For Index As Integer = 0 To totalBytes
            Dim Value As Byte = rawBytes(Index)
            Select Case Value
                ' Letters in the first half of the alphabet move forward 13 places and letters in
                ' the second half move back 13, so 'A' (65) becomes 'N' (78). Applying Encode
                ' twice restores the original text.
                Case 65 To 77, 97 To 109
                    'Uppercase A-M or lowercase a-m
                    ROT13Bytes(Index) = Value + 13
                Case 78 To 90, 110 To 122
                    'Uppercase N-Z or lowercase n-z
                    ROT13Bytes(Index) = Value - 13
                Case Else
                    ROT13Bytes(Index) = Value
            End Select
        Next

        Return Encoding.ASCII.GetString(ROT13Bytes)
    End Function
End Class
End Namespace
