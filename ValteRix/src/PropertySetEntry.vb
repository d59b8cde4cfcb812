' Pairs a property set's format identifier with its offset from the stream start.
Imports System
Imports System.Globalization

Public Class PropertySetEntry
    Public FMTID As Guid
    Public Offset As Int32
    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.CurrentCulture, StringDecoder.qz(-1185121776), Me.FMTID.ToString(), Me.Offset)
    End Function
End Class
