''' <summary>The tick unit that <see cref="TimestampUtils"/> guesses from a value's magnitude.</summary>
Public Enum TimestampResolution
    GoogleTime
    Filetime
    Seconds
    Milliseconds
    Microseconds
End Enum

''' <summary>The timestamp encoding that <see cref="TimestampUtils.IdentifyAlgorithm(Long)"/> guesses from a value's range.</summary>
Public Enum TimestampAlgorithm
    Unknown
    UnixSeconds
    ChromiumTimeSeconds
    UnixMilliseconds
    ChromiumTimeMilliseconds
    UnixMicroseconds
    ChromiumTimeMicroseconds
    WindowsFiletime
End Enum
