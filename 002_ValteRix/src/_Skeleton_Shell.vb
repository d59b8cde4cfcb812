' Placeholder declarations, to be replaced by the real types (issue 6).
Namespace Shell
    Public Enum HiddenItemId : X : End Enum
    Public Enum ItemIDType : X : End Enum
End Namespace
Friend Enum ComResult : X : End Enum
Friend Enum CompareFlags : X : End Enum
Partial Friend NotInheritable Class ShellNative
    Friend Enum ItemCompareMode : X : End Enum
    Friend Enum ItemIdentifier : X : End Enum
    Friend Enum AttributeMask : X : End Enum
    Friend Enum DisplayNameFormat : X : End Enum
    Friend Structure PropertyKeyRef : Dim a As Integer : End Structure
End Class
