Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Security.Cryptography

Namespace Cryptography

    ''' <summary>
    ''' Decrypts whole byte arrays with Triple DES in CBC mode, using a caller-supplied key and IV
    ''' and the provider's default PKCS7 padding. The key must be 16 or 24 bytes and the IV 8 bytes,
    ''' otherwise the provider's setters throw. Nothing here encrypts.
    ''' </summary>
    Public Class TripleDESCrypto
        Implements IDisposable

#Region " Private Variables "
        Private ReadOnly des As TripleDESCryptoServiceProvider
        Private _DisposedValue As Boolean
#End Region

#Region " Constructors "
        Public Sub New(key As Byte(), iv As Byte())
            des = New TripleDESCryptoServiceProvider()
            des.Mode = CipherMode.CBC
            des.Key = key
            des.IV = iv
        End Sub
#End Region

#Region " Public Methods "
        Public Function DecryptBytes(buffer As Byte()) As Byte()
            Using input As New MemoryStream(buffer)
                Using cs As New CryptoStream(input, des.CreateDecryptor(), CryptoStreamMode.Read)
                    Dim _output As Byte() = Nothing
                    ' The buffer is sized at the ciphertext length and trimmed to the bytes
                    ' actually read. For example, a 24-byte ciphertext of 20 plaintext bytes
                    ' returns 20 bytes, while a wrong key or IV usually throws on the padding
                    ' check.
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
            ' Clear releases the provider's key material; the flag is set either way, so repeated
            ' calls do nothing.
            If Not Me._DisposedValue Then
                If disposing Then
                    If Me.des IsNot Nothing Then
                        Me.des.Clear()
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
