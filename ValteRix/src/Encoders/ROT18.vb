Imports System.Text

Namespace Encoders
Public Class ROT18

    Public Shared Function Encode(data As String) As String

        ' A null or empty string gives an empty result.
        If String.IsNullOrEmpty(data) Then Return String.Empty

        ' Encoding.ASCII turns non-ASCII characters into '?' before the rotation is applied.
        Dim rawBytes() As Byte = Encoding.ASCII.GetBytes(data)
        Dim totalBytes As Integer = rawBytes.Length - 1
        Dim ROT18Bytes(totalBytes) As Byte

        For Index As Integer = 0 To totalBytes
            Dim Value As Byte = rawBytes(Index)
            Select Case Value
                ' Letters rotate 13 places within their own case, exactly as in ROT13.
                Case 65 To 77, 97 To 109
                    'Uppercase A-M or lowercase a-m
                    ROT18Bytes(Index) = Value + 13
                Case 78 To 90, 110 To 122
                    'Uppercase N-Z or lowercase n-z
                    ROT18Bytes(Index) = Value - 13
                ' Digits rotate 5 places within 0 to 9, so '3' (51) becomes '8' (56) and '8'
                ' becomes '3' again. Letters and digits together make Encode its own inverse.
                Case 48 To 52
                    '0 to 4
                    ROT18Bytes(Index) = Value + 5
                Case 53 To 57
                    '5 to 9
                    ROT18Bytes(Index) = Value - 5
                Case Else
                    ROT18Bytes(Index) = Value
            End Select
        Next

        Return Encoding.ASCII.GetString(ROT18Bytes)
    End Function
End Class
End Namespace
