Imports System
Imports System.Globalization

Namespace OLE
''' <summary>
''' Type is the tag read from the stream. Data is Nothing for VT_NULL, empty blobs and unlisted
''' types.
''' </summary>
Public Structure PropertyValue
    Public Type As VarType
    Public Data As Object

    Public Overrides Function ToString() As String
        Dim formatStringSPV As String = StringDecoder.qz(-1185121312)
        Return String.Format(CultureInfo.CurrentCulture, formatStringSPV, Type, Data)
    End Function
End Structure
End Namespace
