' Placeholder declarations, to be replaced by the real types (issue 7).
Namespace DiscUtils
    Public Class StreamExtent : End Class
End Namespace
Namespace DiscUtils.Ntfs
    Public Class FileNameAttribute : End Class
    Public Class MasterFileTableEntry : End Class
    Public Class ObjectIdAttribute : End Class
    Public Class StandardInformationAttribute : End Class
    Public Class AttributeListRecord : End Class
    Public Class AttributeListEntry : End Class
    Public Class AttributeRecord : End Class
    Public Class GenericAttribute : End Class
End Namespace
