' Placeholder declarations, to be replaced by the real types (issue 5).
Namespace Serialization.PropertyStore
    Public Class SerializedPropertyStorage : End Class
    Public Enum PropertyKeyType : Numeric : End Enum
    Public Enum VarEnum : X : End Enum
    Public Class SubStream : End Class
End Namespace
