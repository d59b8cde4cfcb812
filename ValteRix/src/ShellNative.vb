' Imports two shell32 functions: one parses a file-system path into an item ID list, and the other
' wraps such a list in an IShellItemNative; both return an HRESULT as Integer.
Imports System.Runtime.InteropServices

Partial Friend NotInheritable Class ShellNative
    <DllImport("shell32.dll", EntryPoint:="SHILCreateFromPath")>
    Friend Shared Function SHILCreateFromPath(<MarshalAs(UnmanagedType.LPWStr)> path As String, ByRef idList As IntPtr, ByRef attributes As UInteger) As Integer
    End Function

    <DllImport("shell32.dll", EntryPoint:="SHCreateShellItem")>
    Friend Shared Function SHCreateShellItem(parentIdList As IntPtr, parentFolder As IntPtr, idList As IntPtr, <MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative) As Integer
    End Function
End Class
