Imports System.Text
Imports ValteRix.Extensions

''' <summary>Represents a UTF8-encoded string, which is validated for length and strips out all extra data after a null terminator is hit.</summary>
Public Class UTF8Validator
    Private _encoding As UTF8Encoding
    Private _decoderException As Boolean
    Private _length As Integer
    Private _originalLength As Integer
    Private _value As String = String.Empty

    ''' <summary>Creates a new <see cref="UTF8Validator"/> instance from the given <see cref="Byte"/> array.</summary>
    ''' <param name="buffer">A <c>Byte()</c> containing the UTF-8 encoded string data to be validated. This array must contain at least one <see cref="Byte"/>.</param>
    Public Sub New(buffer As Byte())
        ' A null buffer throws from buffer.Length and escapes the constructor. An empty buffer
        ' gives an empty Value and a Length of 0.
        Validate(buffer)
    End Sub

    ''' <summary>Gets a value indicating whether a <see cref="DecoderFallbackException"/> was thrown while decoding the UTF8 string.</summary>
    Public ReadOnly Property DecoderException As Boolean
        Get
            Return _decoderException
        End Get
    End Property

    ''' <summary>Gets the byte length of the validated UTF8 data.</summary>
    ''' <returns>An <see cref="Integer"/>.</returns>
    Public ReadOnly Property Length As Integer
        Get
            Return _length
        End Get
    End Property

    ''' <summary>Gets the original byte length of the UTF8 data when this <see cref="UTF8Validator"/> was initialized.</summary>
    ''' <returns>An <see cref="Integer"/>.</returns>
    Public ReadOnly Property OriginalLength As Integer
        Get
            Return _originalLength
        End Get
    End Property

    ''' <summary>Gets the validated string value.</summary>
    ''' <returns>A <see cref="String"/> value containing the validated UTF-8 data. This data is truncated at the null terminator <c>"\0"</c>.</returns>
    Public ReadOnly Property Value As String
        Get
            Return _value
        End Get
    End Property

    ''' <summary>Calculates the number of bytes produced by encoding a set of characters from the specified <see cref="String"/>.</summary>
    ''' <param name="value">The <see cref="String"/> containing the set of characters to encode.</param>
    ''' <returns>The number of bytes produced by encoding the specified characters, or <c>0</c> if <paramref name="value"/> is <see cref="String.Empty"/>.</returns>
    Public Function GetByteCount(value As String) As Integer
        Return _encoding.GetByteCount(value)
    End Function

    ' Validates the given buffer of UTF-8 encoded string data, truncating the buffer at the first null terminator encountered.
    Private Sub Validate(buffer As Byte())
        Try
            ' throwOnInvalidBytes is True, so malformed input raises DecoderFallbackException and
            ' goes to ValidateException instead of being replaced with U+FFFD.
            _encoding = New UTF8Encoding(False, True)
            ' OriginalLength always keeps the full input size. Length is lowered below when a null
            ' is found.
            _originalLength = buffer.Length
            _length = buffer.Length
            _value = _encoding.GetString(buffer)

            Dim nullIndex As Integer = _value.IndexOf(ControlChars.NullChar)

            If nullIndex > -1 Then
                _value = _value.Truncate(nullIndex)
                ' Bytes are recounted by encoding the kept text, because a character index is not
                ' a byte index for multi-byte input. For example, bytes C3 A9 00 41 decode to é,
                ' null and A; the null is at char 1, and Length becomes 2.
                _length = _encoding.GetBytes(_value).Length
            End If
        Catch ex As DecoderFallbackException
            _decoderException = True
            ValidateException(buffer, ex.Index)
        End Try
    End Sub

    ' Validates a UTF-8 encoded string data buffer that caused a DecoderFallbackException.
    Private Sub ValidateException(buffer As Byte(), exIndex As Integer)
        If exIndex < 0 Then
            _length = 0
            _value = String.Empty
        Else
            ' ex.Index is where decoding failed, so only the bytes before it are kept, and Length
            ' is that byte count.
            _length = exIndex
            _value = System.Text.Encoding.UTF8.GetString(buffer, 0, _length)
        End If
    End Sub
End Class
