Namespace DiscUtils.Ntfs
''' <summary>
''' An $OBJECT_ID attribute: the GUID that identifies the file (the birth IDs that may follow it
''' are not read).
''' </summary>
Public NotInheritable Class ObjectIdAttribute
    Inherits GenericAttribute

    Public Sub New(record As AttributeRecord)
        MyBase.New(record)
        ObjectId = Utilities.ToGuidLittleEndian(Utilities.ReadAll(Me.Content), 0)
    End Sub

    Public ReadOnly Property ObjectId As Guid
End Class
End Namespace
