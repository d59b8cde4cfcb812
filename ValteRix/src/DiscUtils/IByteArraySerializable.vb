Namespace DiscUtils

''' <summary>
''' A structure that reads itself from a byte array.
''' </summary>
Public Interface IByteArraySerializable
    ''' <summary>
    ''' Reads the structure at offset and returns the number of bytes it took.
    ''' </summary>
    Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Int32) As Int32
End Interface

End Namespace
