Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' One attribute record as stored in an MFT record: the common header and, for a resident
''' attribute, its value. A non-resident attribute's data lies in clusters outside the record, so
''' its Value is empty.
''' </summary>
Public Class AttributeRecord

    ''' <summary>
    ''' Reads the attribute record that starts at offset in buffer.
    ''' </summary>
    Public Sub New(buffer As Byte(), offset As Integer)
        AttributeType = CType(Utilities.ToUInt32LittleEndian(buffer, offset), AttributeType)
        Length = Utilities.ToInt32LittleEndian(buffer, offset + &H4)
        IsNonResident = buffer(offset + &H8) <> 0
        Name = Encoding.Unicode.GetString(buffer, offset + Utilities.ToUInt16LittleEndian(buffer, offset + &HA), buffer(offset + &H9) * 2)
        Flags = Utilities.ToUInt16LittleEndian(buffer, offset + &HC)
        AttributeId = Utilities.ToUInt16LittleEndian(buffer, offset + &HE)
        Value = New Byte() {}
        If Not IsNonResident Then
            Value = New Byte(Utilities.ToInt32LittleEndian(buffer, offset + &H10) - 1) {}
            Array.Copy(buffer, offset + Utilities.ToUInt16LittleEndian(buffer, offset + &H14), Value, 0, Value.Length)
        End If
    End Sub

    Public ReadOnly Property AttributeType As AttributeType

    ''' <summary>
    ''' The length of the whole record, header included.
    ''' </summary>
    Public ReadOnly Property Length As Integer

    Public ReadOnly Property IsNonResident As Boolean

    ''' <summary>
    ''' The attribute's name, empty for an unnamed attribute.
    ''' </summary>
    Public ReadOnly Property Name As String

    ''' <summary>
    ''' Compressed (&amp;H1), Encrypted (&amp;H4000) and Sparse (&amp;H8000).
    ''' </summary>
    Public ReadOnly Property Flags As UInt16

    Public ReadOnly Property AttributeId As UInt16

    Public ReadOnly Property Value As Byte()
End Class
End Namespace
