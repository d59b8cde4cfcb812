Imports System.IO

''' <summary>Provides options for binary indexing.</summary>
Public Enum BinaryPrefix
    ''' <summary>
    ''' Members take implicit values 0 to 6 in this order, so inserting or reordering members
    ''' changes their numeric values.
    ''' </summary>
    None
    [Byte]
    Kilobyte
    Megabyte
    Gigabyte
    Terabyte
    Petabyte
End Enum

''' <summary>The GuidVersion is the 4 highest bits of the 7th byte in a GUID.</summary>
Public Enum GuidVersion
    ''' <summary>
    ''' A 4-bit field allows 0 to 15. Only 1 to 4 are named here, and other values still convert to
    ''' this type without a name.
    ''' </summary>
    TimeBased = 1
    Reserved = 2
    NameBased = 3
    Random = 4
End Enum

''' <summary>Exposes method that supports reading of images from a stream.</summary>
Public Interface IStreamReadable
    ''' <summary>Initializes the current instance by reading from the given stream.</summary>
    ''' <param name="inStream">A stream containing data to be read.</param>
    Sub ReadFrom(inStream As Stream)
End Interface

''' <summary>Exposes method that instructs an object to initialize itself from the given binary stream.</summary>
Public Interface IBinaryReadable
    ''' <summary>Initializes the current instance by reading from the given reader.</summary>
    ''' <param name="reader">A <see cref="BinaryReader"/> containing data to be read.</param>
    Sub ReadFrom(reader As BinaryReader)
End Interface

''' <summary>Exposes method that instructs an object to initialize itself from a given stream.</summary>
Public Interface IBinaryTryReadable
    ''' <summary>Initializes the current instance by reading from the given reader.</summary>
    ''' <param name="reader">A <see cref="BinaryReader"/> containing data to be read.</param>
    ''' <returns><see langword="True"/> if reading was successful; otherwise, <see langword="False"/></returns>
    Function TryRead(reader As BinaryReader) As Boolean
End Interface

''' <summary>Exposes method that instructs an object to initialize itself from a given stream.</summary>
Public Interface IBinaryTryReadable(Of In T)
    ''' <summary>Initializes the current instance by reading from the given reader.</summary>
    ''' <param name="reader">A <see cref="BinaryReader"/> containing data to be read.</param>
    ''' <param name="value">Specifies a value in which to pass arguments to child structures.</param>
    ''' <returns><see langword="True"/> if reading was successful; otherwise, <see langword="False"/></returns>
    Function TryRead(reader As BinaryReader, value As T) As Boolean
End Interface

#Region "API Types"

''' <summary>
''' The sequential Unicode layout marshals to 12 bytes of integers, 16 of class GUID and 128
''' two-byte chars, 284 bytes in all. dbcc_size must hold that size before the structure is passed
''' to Windows.
''' </summary>
<Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)>
Public Structure DEV_BROADCAST_DEVICEINTERFACE
    Public dbcc_size As Integer
    Public dbcc_devicetype As Integer
    Public dbcc_reserved As Integer
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=16, ArraySubType:=Runtime.InteropServices.UnmanagedType.U1)> Public dbcc_classguid() As Byte
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=128)> Public dbcc_name() As Char
End Structure

#End Region
