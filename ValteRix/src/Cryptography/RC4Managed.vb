Option Strict On
Option Explicit On
Option Infer Off

Imports System.Security.Cryptography

Namespace Cryptography

    ''' <summary>
    ''' Implements the RC4 stream cipher. The key schedule runs once in the constructor, and every
    ''' later Encrypt or Decrypt call continues the same keystream. Because output is input XOR
    ''' keystream, EncryptBytes and DecryptBytes compute the same thing. To decrypt, use a new
    ''' instance with the same key and feed the bytes in the same order. The properties describe a
    ''' stream cipher and reject any setting that would need blocks, an IV or padding.
    ''' </summary>
    Public Class RC4Managed
        Implements IDisposable

#Region " Private Variables "
        ''' <summary>
        ''' A 256-entry permutation of 0 to 255 that both the key schedule and every transform
        ''' modify in place.
        ''' </summary>
        Private ReadOnly s As Byte() = New Byte(0 To 255) {}
        ''' <summary>
        ''' The caller's key array is held by reference, so Dispose also zeroes the array the caller
        ''' passed in.
        ''' </summary>
        Private ReadOnly k As Byte()
        ''' <summary>
        ''' Used as the modulus that repeats the key across 256 positions. An empty key makes this
        ''' 0, and Initialize then throws DivideByZeroException.
        ''' </summary>
        Private ReadOnly l As Integer
        ' The keystream indices go on from one call to the next, as the state table does.
        Private idx1 As Integer
        Private idx2 As Integer
        Private _DisposedValue As Boolean
#End Region

#Region " Constructors "
        Public Sub New(key As Byte())
            Me.k = key
            Me.l = key.Length
            ReDim s(0 To 255)
            Initialize()
        End Sub
#End Region

#Region " RC4 Variables "
        Public Property BlockSize() As Integer
            Set(value As Integer)
                ' Only 8 or 0 is accepted, and the getter always reports 8.
                If value <> 8 Then
                    If value <> 0 Then
                        Throw New CryptographicException("Invalid algorithm block size.")
                    End If
                End If
            End Set
            Get
                Return 8
            End Get
        End Property

        Public Property IV() As Byte()
            Set(value As Byte())
                ' Nothing or an array of at most one byte is accepted and ignored; the getter
                ' returns a new single zero byte each time.
                If value IsNot Nothing AndAlso value.Length > 1 Then
                    Throw New CryptographicException("Invalid initialization vector size.")
                    ' RC4 doesn't use an IV.
                End If
            End Set
            Get
                Return New Byte(0 To 0) {}
            End Get
        End Property

        Public ReadOnly Property Key() As Byte()
            Get
                Return k
            End Get
        End Property

        Public ReadOnly Property LegalBlockSizes() As KeySizes()
            Get
                Return New KeySizes() {New KeySizes(8, 8, 0)}
            End Get
        End Property

        Public ReadOnly Property LegalKeySizes() As KeySizes()
            Get
                ' Allows 8 to 2048 bits in steps of 8, that is, 1 to 256 bytes; the constructor
                ' itself does not check this.
                Return New KeySizes() {New KeySizes(8, 2048, 8)}
            End Get
        End Property

        Public Property Mode() As CipherMode
            Set(value As CipherMode)
                ' Reports OFB because, as in output feedback, a keystream independent of the data
                ' is XORed onto it.
                If value <> CipherMode.OFB Then
                    Throw New CryptographicException("Mode of operation is not available.")
                End If
            End Set
            Get
                Return CipherMode.OFB
            End Get
        End Property

        Public Property Padding() As PaddingMode
            Set(value As PaddingMode)
                If value <> PaddingMode.None Then
                    Throw New CryptographicException("No way. This is a stream cipher. No padding.")
                End If
            End Set
            Get
                Return PaddingMode.None
            End Get
        End Property
#End Region

#Region " Public Methods "
        Public Function EncryptBytes(inputBuffer As Byte()) As Byte()
            Dim _outputBuffer As Byte() = New Byte((inputBuffer.Length) - 1) {}
            TransformData(inputBuffer, _outputBuffer)
            Return _outputBuffer
        End Function

        Public Function DecryptBytes(inputBuffer As Byte()) As Byte()
            Dim _outputBuffer As Byte() = New Byte((inputBuffer.Length) - 1) {}
            TransformData(inputBuffer, _outputBuffer)
            Return _outputBuffer
        End Function
#End Region

#Region " Private Methods "
        Private Sub Initialize()
            ' This local shadows the field of the same name, so the field indices stay 0 until the
            ' first transform.
            Dim idx1 As Integer
            Dim temp As Byte
            Dim i As Integer = 0
            Do
                s(i) = CByte(i)
                i += 1
            Loop While i <= 255
            idx1 = 0
            Dim j As Integer = 0
            Do
                ' Each step adds the current entry and the key byte at j Mod l, then swaps. For
                ' example, at j=0 idx1 becomes k(0), so s(0) trades places with s(k(0)). A 5-byte
                ' key is reused at positions 0, 5, 10 and so on.
                idx1 = ((idx1 + CInt(s(j)) + CInt(k(j Mod l))) Mod 256)
                temp = s(j)
                s(j) = s(idx1)
                s(idx1) = temp
                j += 1
            Loop While j <= 255
        End Sub

        ''' <summary>
        ''' outputBuffer is ByRef and is replaced with a new array of the input length, so whatever
        ''' array the caller passed is discarded. It only has to be non-Nothing for the null check.
        ''' </summary>
        Private Function TransformData(inputBuffer As Byte(), ByRef outputBuffer As Byte()) As Integer
            If _DisposedValue Then
                Throw New ObjectDisposedException(Me.GetType().FullName)
            End If
            If inputBuffer Is Nothing OrElse outputBuffer Is Nothing Then
                Throw New ArgumentNullException()
            End If
            Dim i As Integer
            Dim inputLen As Integer = inputBuffer.Length
            outputBuffer = New Byte(0 To inputLen - 1) {}
            Dim temp As Byte
            For i = 0 To inputLen - 1
                ' On the first byte after setup, idx1 becomes 1 and idx2 becomes s(1). Those two
                ' entries are swapped, and the keystream byte is the entry at their sum Mod 256.
                idx1 = ((idx1 + 1) Mod 256)
                idx2 = ((idx2 + CInt(s(idx1))) Mod 256)
                temp = s(idx1)
                s(idx1) = s(idx2)
                s(idx2) = temp
                Dim idx3 As Integer = ((CInt(s(idx1)) + CInt(s(idx2))) Mod 256)
                outputBuffer(i) = inputBuffer(i) Xor s(idx3)
            Next
            Return inputLen
        End Function
#End Region

#Region " IDisposable Implementation "

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me._DisposedValue Then
                If disposing Then
                    ' Zeroes the key (including the caller's array) and the state table. Any later
                    ' transform throws ObjectDisposedException because the flag below is set.
                    Array.Clear(k, 0, k.Length)
                    Array.Clear(s, 0, s.Length)
                End If
            End If
            Me._DisposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
