Imports System.Collections.Generic
Imports System.IO

Namespace DiscUtils.Ntfs
''' <summary>
''' One MFT record ("FILE"), with its update sequence fix-ups applied and its attribute records
''' read up to the end marker.
''' </summary>
Public Class MasterFileTableEntry

    ''' <summary>
    ''' The update sequence protects the last two bytes of every 512-byte stride.
    ''' </summary>
    Private Const FixupStride As Integer = 512

    Private ReadOnly _attributes As List(Of GenericAttribute) = New List(Of GenericAttribute)()

    ''' <summary>
    ''' Reads a raw MFT record. The given array is left unchanged.
    ''' </summary>
    Public Sub New(record As Byte())
        Dim data() As Byte = CType(record.Clone(), Byte())
        If data.Length < &H18 OrElse Utilities.BytesToString(data, 0, 4) <> "FILE" Then
            Throw New IOException("Not an MFT record (no FILE signature)")
        End If

        ' The first array entry is the sequence number each stride ends with; the next ones are
        ' the original bytes it replaced.
        Dim usaOffset As Integer = Utilities.ToUInt16LittleEndian(data, &H4)
        Dim usaCount As Integer = Utilities.ToUInt16LittleEndian(data, &H6)
        For i As Integer = 1 To usaCount - 1
            Dim pos As Integer = i * FixupStride - 2
            If data(pos) <> data(usaOffset) OrElse data(pos + 1) <> data(usaOffset + 1) Then
                Throw New IOException("MFT record fix-up mismatch in sector " & (i - 1))
            End If
            data(pos) = data(usaOffset + i * 2)
            data(pos + 1) = data(usaOffset + i * 2 + 1)
        Next

        Dim offset As Integer = Utilities.ToUInt16LittleEndian(data, &H14)
        While offset + 8 <= data.Length AndAlso Utilities.ToUInt32LittleEndian(data, offset) <> &HFFFFFFFFUI
            Dim rec As New AttributeRecord(data, offset)
            If rec.Length <= 0 Then
                Exit While
            End If
            _attributes.Add(CreateAttribute(rec))
            offset += rec.Length
        End While
    End Sub

    Public ReadOnly Property Attributes As List(Of GenericAttribute)
        Get
            Return _attributes
        End Get
    End Property

    Private Shared Function CreateAttribute(rec As AttributeRecord) As GenericAttribute
        Select Case rec.AttributeType
            Case AttributeType.FileName
                Return New FileNameAttribute(rec)
            Case AttributeType.StandardInformation
                Return New StandardInformationAttribute(rec)
            Case AttributeType.ObjectId
                Return New ObjectIdAttribute(rec)
            Case AttributeType.AttributeList
                Return New AttributeListAttribute(rec)
            Case Else
                Return New GenericAttribute(rec)
        End Select
    End Function
End Class
End Namespace
