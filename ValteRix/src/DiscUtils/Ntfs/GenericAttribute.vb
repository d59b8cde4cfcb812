Namespace DiscUtils.Ntfs
''' <summary>
''' An attribute of an MFT entry, with its resident value as Content. Subclasses decode the value
''' of the types they know.
''' </summary>
Public Class GenericAttribute

    Public Sub New(record As AttributeRecord)
        Me.Record = record
        Me.Content = New ByteArrayBuffer(record.Value)
    End Sub

    Public ReadOnly Property Record As AttributeRecord

    Public ReadOnly Property AttributeType As AttributeType
        Get
            Return Record.AttributeType
        End Get
    End Property

    Public ReadOnly Property Content As IBuffer
End Class
End Namespace
