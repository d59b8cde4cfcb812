Option Strict On
Option Explicit On
Option Infer Off

Imports System.Security.Cryptography

Namespace Cryptography

    ''' <summary>
    ''' Shared helpers that hash a whole buffer and return its digest. Each call creates and
    ''' disposes its own hasher, so no state is kept between calls. The digests are 64 bytes for
    ''' SHA-512, 48 for SHA-384, 32 for SHA-256, 20 for SHA-1 and 16 for MD5.
    ''' </summary>
    Public Class Hashing

        ''' <summary>
        ''' The key may be any length; per HMAC, a key longer than the hash block (128 bytes for
        ''' SHA-512) is hashed first, and a shorter one is zero-padded.
        ''' </summary>
        Public Shared Function HMACSHA512(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
            Using _hash As New HMACSHA512(key)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        ''' <summary>
        ''' The one-argument overloads key the HMAC with a fixed blob from BinaryResources. Their
        ''' digests match only values computed with that same blob, so changing the resource changes
        ''' every result they return.
        ''' </summary>
        Public Shared Function HMACSHA512(ByVal buffer As Byte()) As Byte()
            Using _hash As New HMACSHA512(BinaryResources.FirstBlob)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        ''' <summary>
        ''' Keyed with a different blob from the SHA-512 overload, so the two fixed-key families
        ''' never share a key.
        ''' </summary>
        Public Shared Function HMACSHA384(ByVal buffer As Byte()) As Byte()
            Using _hash As New HMACSHA384(BinaryResources.SecondBlob)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        Public Shared Function HMACSHA384(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
            Using _hash As New HMACSHA384(key)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        Public Shared Function HMACSHA256(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
            Using _hash As New HMACSHA256(key)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        Public Shared Function HMACSHA1(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
            Using _hash As New HMACSHA1(key)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        ''' <summary>
        ''' Uses its own resource blob as the key; the result is a 20-byte digest.
        ''' </summary>
        Public Shared Function HMACSHA1(ByVal buffer As Byte()) As Byte()
            Using _hash As New HMACSHA1(BinaryResources.ThirdBlob)
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

        Public Shared Function HMACMD5(ByVal buffer As Byte(), ByVal key As Byte()) As Byte()
            Using hmac As New HMACMD5(key)
                Return hmac.ComputeHash(buffer)
            End Using
        End Function

        ''' <summary>
        ''' Uses a fourth blob as the key, giving a 16-byte digest.
        ''' </summary>
        Public Shared Function HMACMD5(ByVal buffer As Byte()) As Byte()
            Using hmac As New HMACMD5(BinaryResources.FourthBlob)
                Return hmac.ComputeHash(buffer)
            End Using
        End Function

        ''' <summary>
        ''' A plain unkeyed hash; the same input always gives the same 20 bytes.
        ''' </summary>
        Public Shared Function SHA1(buffer As Byte()) As Byte()
            Using _hash As New SHA1CryptoServiceProvider()
                Return _hash.ComputeHash(buffer)
            End Using
        End Function

    End Class

End Namespace
