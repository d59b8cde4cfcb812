Imports System.IO
Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' One entry of an $ATTRIBUTE_LIST value: which attribute (type, name, first VCN) lives in which
''' MFT record. Records order by type, then name, then start VCN.
''' </summary>
Public Class AttributeListRecord
    Implements IByteArraySerializable, IDiagnosticTraceable, IComparable(Of AttributeListRecord)

    Public Property AttributeType As AttributeType

    Public Property RecordLength As UInt16

    Public Property StartVcn As UInt64

    ''' <summary>
    ''' The file reference of the MFT record holding the attribute: record number in the low 48
    ''' bits, sequence number in the high 16.
    ''' </summary>
    Public Property BaseFileReference As UInt64

    Public Property AttributeId As UInt16

    Public Property Name As String = String.Empty

    ''' <summary>
    ''' The size on disk: the 26-byte header and the UTF-16 name, rounded up to 8 bytes.
    ''' </summary>
    Public ReadOnly Property Size As Integer
        Get
            Return Utilities.RoundUp(&H1A + Name.Length * 2, 8)
        End Get
    End Property

    ''' <summary>
    ''' Reads the entry at offset and returns its length, or 0 when no entry fits there.
    ''' </summary>
    Public Function ReadFrom(buffer() As Byte, offset As Integer) As Integer Implements IByteArraySerializable.ReadFrom
        If offset + &H1A > buffer.Length Then
            Return 0
        End If
        AttributeType = CType(Utilities.ToUInt32LittleEndian(buffer, offset), AttributeType)
        RecordLength = Utilities.ToUInt16LittleEndian(buffer, offset + &H4)
        StartVcn = Utilities.ToUInt64LittleEndian(buffer, offset + &H8)
        BaseFileReference = Utilities.ToUInt64LittleEndian(buffer, offset + &H10)
        AttributeId = Utilities.ToUInt16LittleEndian(buffer, offset + &H18)
        Name = Encoding.Unicode.GetString(buffer, offset + buffer(offset + &H7), buffer(offset + &H6) * 2)
        Return RecordLength
    End Function

    Public Sub Dump(writer As TextWriter, indent As String) Implements IDiagnosticTraceable.Dump
        writer.WriteLine(indent & "ATTRIBUTE LIST RECORD")
        writer.WriteLine(indent & "                 Type: " & AttributeType.ToString())
        writer.WriteLine(indent & "        Record Length: " & RecordLength)
        writer.WriteLine(indent & "                 Name: " & Name)
        writer.WriteLine(indent & "            Start VCN: " & StartVcn)
        writer.WriteLine(indent & "  Base File Reference: MFT:" & (BaseFileReference And &HFFFFFFFFFFFFUL) & " (seq: " & (BaseFileReference >> 48) & ")")
        writer.WriteLine(indent & "         Attribute ID: " & AttributeId)
    End Sub

    Public Function CompareTo(other As AttributeListRecord) As Integer Implements IComparable(Of AttributeListRecord).CompareTo
        Dim result As Integer = AttributeType.CompareTo(other.AttributeType)
        If result = 0 Then
            result = String.Compare(Name, other.Name, StringComparison.OrdinalIgnoreCase)
        End If
        If result = 0 Then
            result = StartVcn.CompareTo(other.StartVcn)
        End If
        Return result
    End Function
End Class
End Namespace
