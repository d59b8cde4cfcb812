Namespace DiscUtils.Ntfs
''' <summary>
''' A read-only view of one $ATTRIBUTE_LIST entry.
''' </summary>
Public Class AttributeListEntry

    ''' <summary>
    ''' Each property reads through to this record at call time, so changes made to the record later
    ''' show here too.
    ''' </summary>
    Private ReadOnly _record As AttributeListRecord

    ''' <summary>
    ''' The entry keeps the given record itself, not a copy of its values.
    ''' </summary>
    Public Sub New(record As AttributeListRecord)
        _record = record
    End Sub

    Public ReadOnly Property AttributeType As AttributeType
        Get
            Return _record.AttributeType
        End Get
    End Property

    Public ReadOnly Property RecordLength As UInt16
        Get
            Return _record.RecordLength
        End Get
    End Property

    Public ReadOnly Property StartVcn As UInt64
        Get
            Return _record.StartVcn
        End Get
    End Property

    Public ReadOnly Property BaseFileReference As UInt64
        Get
            Return _record.BaseFileReference
        End Get
    End Property

    Public ReadOnly Property AttributeId As UInt16
        Get
            Return _record.AttributeId
        End Get
    End Property

    ''' <summary>
    ''' This is empty for an unnamed attribute, since the record's Name starts as String.Empty.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            Return _record.Name
        End Get
    End Property
End Class
End Namespace
