''' <summary>
''' Converts the timestamp formats found in Windows structures to DateTime.
''' </summary>
Public NotInheritable Class DateConverter

    ''' <summary>
    ''' A FILETIME (100-nanosecond intervals since 1601-01-01 UTC) as a UTC DateTime.
    ''' </summary>
    Public Shared Function FromFiletime(ByVal filetime As Long) As DateTime
        Return DateTime.FromFileTimeUtc(filetime)
    End Function

    ''' <summary>
    ''' A packed FAT date (low 16 bits) and FAT time (high 16 bits), as shell items store them.
    ''' A zero date gives DateTime.MinValue.
    ''' </summary>
    Public Shared Function FromWinDos(ByVal value As UInt32) As DateTime
        Dim fatDate As Integer = CInt(value And &HFFFFUI)
        Dim fatTime As Integer = CInt(value >> 16)
        If fatDate = 0 Then
            Return DateTime.MinValue
        End If
        Return New DateTime(1980 + (fatDate >> 9), (fatDate >> 5) And &HF, fatDate And &H1F,
                            fatTime >> 11, (fatTime >> 5) And &H3F, (fatTime And &H1F) * 2)
    End Function

    ''' <summary>
    ''' Milliseconds since 1970-01-01 UTC as a UTC DateTime.
    ''' </summary>
    Public Shared Function FromUnixMilliseconds(ByVal milliseconds As Long) As DateTime
        Return DateTimeOffset.FromUnixTimeMilliseconds(milliseconds).UtcDateTime
    End Function
End Class
