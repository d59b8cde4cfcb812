''' <summary>
''' Guesses the unit or epoch of a raw timestamp purely from its size, using fixed inclusive
''' thresholds. The resolution helpers split values by digit count. IdentifyAlgorithm matches a
''' value against disjoint ranges, each scaled from the previous one by 1000, or by 10 for the
''' FILETIME range.
''' </summary>
Public Class TimestampUtils
    Public Shared Function GetTickResolution(value As Long) As TimestampResolution
        ' Values of at most 17 digits count as GoogleTime and longer ones as Filetime. Negative
        ' values always take the first branch.
        If value <= 99999999999999999 Then
            Return TimestampResolution.GoogleTime
        Else
            Return TimestampResolution.Filetime
        End If
    End Function

    ''' <summary>
    ''' Path ts can be 7, 8, 9, 10, 11, 12, 13 or 14 digits
    ''' </summary>
    Public Shared Function GetUnixResolution(value As Long) As TimestampResolution
        If value <= 253402300799 Then ' 31/12/9999 23:59:59
            Return TimestampResolution.Seconds
        ElseIf value <= 140737488355327 Then
            Return TimestampResolution.Milliseconds
        Else
            Return TimestampResolution.Microseconds
        End If
    End Function

    Public Shared Function GetUnixResolution(value As Double) As TimestampResolution
        ' Uses the same thresholds for Double. NaN fails both comparisons and so comes out as
        ' Microseconds.
        If value <= 253402300799.0R Then ' 31/12/9999 23:59:59
            Return TimestampResolution.Seconds
        ElseIf value <= 140737488355327.0R Then
            Return TimestampResolution.Milliseconds
        Else
            Return TimestampResolution.Microseconds
        End If
    End Function

    Public Shared Function IdentifyAlgorithm(value As Decimal?) As TimestampAlgorithm
        If Not value.HasValue Then Return TimestampAlgorithm.Unknown

        ' VB To ranges are inclusive and do not overlap, so their order does not matter. A value
        ' in a gap, such as 5000000000, returns Unknown. For example, 1600000000000 lies in the
        ' third range and is UnixMilliseconds.
        Select Case value
            Case 946684800 To 4133894400
                Return TimestampAlgorithm.UnixSeconds
            Case 12591158400 To 15778368000
                Return TimestampAlgorithm.ChromiumTimeSeconds
            Case 946684800000 To 4133894400000
                Return TimestampAlgorithm.UnixMilliseconds
            Case 12591158400000 To 15778368000000
                Return TimestampAlgorithm.ChromiumTimeMilliseconds
            Case 946684800000000 To 4133894400000000
                Return TimestampAlgorithm.UnixMicroseconds
            Case 12591158400000000 To 15778368000000000
                Return TimestampAlgorithm.ChromiumTimeMicroseconds
            Case 125911584000000000 To 157783680000000000
                Return TimestampAlgorithm.WindowsFiletime
            Case Else
                Return TimestampAlgorithm.Unknown
        End Select
    End Function

    Public Shared Function IdentifyAlgorithm(value As Long) As TimestampAlgorithm
        Select Case value
            Case 946684800 To 4133894400
                Return TimestampAlgorithm.UnixSeconds
            Case 12591158400 To 15778368000
                Return TimestampAlgorithm.ChromiumTimeSeconds
            Case 946684800000 To 4133894400000
                Return TimestampAlgorithm.UnixMilliseconds
            Case 12591158400000 To 15778368000000
                Return TimestampAlgorithm.ChromiumTimeMilliseconds
            Case 946684800000000 To 4133894400000000
                Return TimestampAlgorithm.UnixMicroseconds
            Case 12591158400000000 To 15778368000000000
                Return TimestampAlgorithm.ChromiumTimeMicroseconds
            Case 125911584000000000 To 157783680000000000
                Return TimestampAlgorithm.WindowsFiletime
            Case Else
                Return TimestampAlgorithm.Unknown
        End Select
    End Function
End Class
