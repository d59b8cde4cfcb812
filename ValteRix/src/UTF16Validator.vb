''' <summary>
''' Decodes a byte buffer once, in the constructor, as little-endian UTF-16 that throws on invalid
''' bytes, and exposes the outcome through read-only properties. On failure it sets DecoderException
''' and keeps only the text decoded from the bytes before the fault.
''' </summary>
Public Class UTF16Validator
    Private mb_DecoderException As Boolean
    Private mi_Length As Integer
    Private mi_OriginalLength As Integer
    Private ms_Value As String = String.Empty

    Public Sub New(buffer As Byte())
        InternalDecoder(buffer)
    End Sub

    Public ReadOnly Property DecoderException() As Boolean
        Get
            Return mb_DecoderException
        End Get
    End Property

    Public ReadOnly Property Length() As Integer
        Get
            Return mi_Length
        End Get
    End Property

    Public ReadOnly Property OriginalLength() As Integer
        Get
            Return mi_OriginalLength
        End Get
    End Property

    Public ReadOnly Property Value() As String
        Get
            Return ms_Value
        End Get
    End Property

    Private Sub InternalDecoder(buffer As Byte())
        Try
            Dim encoding As New System.Text.UnicodeEncoding(False, True, True)
            ' OriginalLength is set before decoding so it survives a failure. Length starts equal
            ' to it and only shrinks in InternalLength.
            mi_OriginalLength = buffer.Length
            mi_Length = buffer.Length
            ms_Value = encoding.GetString(buffer)
        Catch ex As System.Text.DecoderFallbackException
            mb_DecoderException = True
            InternalLength(buffer, ex.Index)
        End Try
    End Sub

    Private Sub InternalLength(buffer As Byte(), exceptionIndex As Integer)
        If exceptionIndex >= 0 Then
            mi_Length = exceptionIndex
            ' Length is a byte count here. Decoding just that prefix with the non-throwing
            ' Encoding.Unicode gives the readable part.
            ms_Value = System.Text.Encoding.Unicode.GetString(buffer, 0, mi_Length)
        Else
            mi_Length = 0
            ms_Value = String.Empty
        End If
    End Sub

End Class
