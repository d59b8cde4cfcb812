' Builds a sorted array of date and time format strings: the patterns a culture-independent
' DateTimeFormatInfo reports for seven standard format specifiers, plus fourteen fixed strings
' from StringDecoder.qz, all merged into one list.
#Region "Imports"

Imports System.Globalization

#End Region

Public Class DateTimePatterns

    ''' <summary>Gets the known date and time patterns, sorted.</summary>
    ''' <returns>The list of patterns.</returns>
    Public Shared Function GetAllDateTimePatterns() As String()
        Dim patterns As String()
        Dim formatInfo As DateTimeFormatInfo
        Dim list As New List(Of String)

        ' The parameterless constructor gives an invariant-culture instance, so the patterns
        ' gathered do not depend on the machine's current culture.
        formatInfo = New DateTimeFormatInfo()

        ' One specifier can yield several patterns, and nothing removes duplicates across
        ' specifiers.
        patterns = formatInfo.GetAllDateTimePatterns("d"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("D"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("f"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("g"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("G"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("s"c)
        list.AddRange(patterns)
        patterns = formatInfo.GetAllDateTimePatterns("U"c)
        list.AddRange(patterns)

        list.Add(StringDecoder.qz(-1185129629))
        list.Add(StringDecoder.qz(-1185129537))
        list.Add(StringDecoder.qz(-1185129526))
        list.Add(StringDecoder.qz(-1185129501))
        list.Add(StringDecoder.qz(-1185129925))
        list.Add(StringDecoder.qz(-1185129902))
        list.Add(StringDecoder.qz(-1185129884))
        list.Add(StringDecoder.qz(-1185129798))
        list.Add(StringDecoder.qz(-1185129771))
        list.Add(StringDecoder.qz(-1185129757))
        list.Add(StringDecoder.qz(-1185129168))
        list.Add(StringDecoder.qz(-1185129141))
        list.Add(StringDecoder.qz(-1185129115))
        list.Add(StringDecoder.qz(-1185129026))

        ' The default string comparer sorts the whole list, so the fourteen added strings end up
        ' among the standard patterns rather than at the end.
        list.Sort()

        Return list.ToArray()
    End Function

End Class
