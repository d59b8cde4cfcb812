' Pairs a property identifier with its byte offset from the start of its property set.
Imports System.Globalization

Namespace OLE

Public Structure PropertyEntry
    Public Id As Integer
    Public Offset As Integer

    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.CurrentCulture, StringDecoder.qz(-1185122091), Id, Offset)
    End Function
End Structure
End Namespace
