Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Security.Cryptography

Namespace Cryptography

    ''' <summary>
    ''' Derives AES key material from a password and salt with PBKDF2 (10000 iterations of
    ''' HMAC-SHA256), then encrypts or decrypts whole byte arrays in memory. Both sides must use the
    ''' same password and salt. Each call creates a fresh encryptor or decryptor from the same
    ''' provider, so one instance can do both directions.
    ''' </summary>
    Public Class AesCrypto
        Implements IDisposable

#Region " Private Variables "
        Private ReadOnly aes As AesCryptoServiceProvider
        Private ReadOnly key As Rfc2898DeriveBytes
        Private ReadOnly iV As Byte()
        Private _DisposedValue As Boolean
#End Region

#Region " Constructors "
        Public Sub New(password As String, salt As Byte())
            key = New Rfc2898DeriveBytes(password, salt, 10000, HashAlgorithmName.SHA256)
            ' The first 16 derived bytes become the IV and the next 32 become the 256-bit key.
            ' Swapping these two GetBytes calls changes both values, and data encrypted before the
            ' change could no longer be decrypted.
            iV = key.GetBytes(16)
            aes = New AesCryptoServiceProvider()
            aes.Key = key.GetBytes(32)
            aes.IV = iV
        End Sub
#End Region

#Region " Public Methods "
        Public Function EncryptBytes(buffer As Byte()) As Byte()
            Dim output As New MemoryStream()
            Using cs As New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                Try
                    cs.Write(buffer, 0, buffer.Length)
                    ' Writes the last padded block; the provider's default PKCS7 padding makes the
                    ' output a multiple of 16, so 20 input bytes give 32 and 16 give 32.
                    cs.FlushFinalBlock()
                Catch ex As CryptographicException
                    Throw
                End Try
            End Using
            ' ToArray still works after the CryptoStream has closed the MemoryStream, so the
            ' ciphertext is read only once the stream is fully flushed.
            Return output.ToArray()
        End Function

        Public Function DecryptBytes(buffer As Byte()) As Byte()
            Using input As New MemoryStream(buffer)
                Using cs As New CryptoStream(input, aes.CreateDecryptor(), CryptoStreamMode.Read)
                    Dim _output As Byte() = Nothing
                    ' The ciphertext length is an upper bound on the plaintext, because padding
                    ' only ever adds bytes. ReadAtLeast with throwOnEndOfStream False reads until
                    ' the buffer is full or the stream ends, and the array is then trimmed to the
                    ' count actually read. For example, a 32-byte ciphertext of 20 plaintext bytes
                    ' reads 20 and trims to 20. A wrong password or salt usually shows up here as
                    ' a padding CryptographicException.
                    ReDim _output(CInt(input.Length - 1))
                    Try
                        ReDim Preserve _output(cs.ReadAtLeast(_output, _output.Length, False) - 1)
                    Catch ex As CryptographicException
                        Throw
                    End Try
                    Return _output
                End Using
            End Using
        End Function
#End Region

#Region " IDisposable Implementation "

        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Releases the provider and the derive-bytes object only on explicit disposal; the
            ' flag is set either way, so a second call does nothing.
            If Not Me._DisposedValue Then
                If disposing Then
                    If Me.aes IsNot Nothing Then
                        Me.aes.Dispose()
                    End If
                    If Me.key IsNot Nothing Then
                        Me.key.Dispose()
                    End If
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
