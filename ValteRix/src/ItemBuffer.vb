' Header of unsigned integer fields followed by a fixed-length byte payload, laid out sequentially
' so it can be marshaled to native memory.
Imports System.Runtime.InteropServices

Friend Structure ItemBuffer
    Public Id As UInteger
    Public Major As UShort
    Public Minor As UShort
    Public Flags As UShort
    Public Kind As UShort
    Public Level As UShort
    Public Padding As UShort
    Public Size As UInteger
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=131068)>
    Public Payload As Byte()
End Structure
