' Placeholder declarations, to be replaced by the real types (issue 4).
Namespace OLE
    Public Enum DEColor : Red : End Enum
    Public Enum STGType : Invalid : End Enum
    Public Class FileHeader : End Class
    Public Enum ChainType : RegularStream : End Enum
    Public Enum VarType : X : End Enum
End Namespace
