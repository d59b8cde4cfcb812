' Holds one decoded property: its variant type tag and its value, or Nothing.
Imports System
Imports System.Globalization

Namespace OLE
Public Structure PropertyValue
    Public Type As VarType
    Public Data As Object

    Public Overrides Function ToString() As String
        Return String.Format(CultureInfo.CurrentCulture, StringDecoder.qz(-1185121312), Type, Data)
    End Function
End Structure
End Namespace
