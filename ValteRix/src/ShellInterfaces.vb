Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

''' <summary>
''' Each Guid must equal the native interface ID, or casting a COM object to this interface fails.
''' Members fill vtable slots after IUnknown in declaration order, so none may be reordered,
''' inserted or removed.
''' </summary>
<ComImport(), Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItemNative
    ''' <summary>
    ''' PreserveSig returns the HRESULT as ComResult instead of throwing. Callers must check it
    ''' before using result.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function BindToHandler(<[In]()> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef result As IntPtr) As ComResult

    ''' <summary>
    ''' Without PreserveSig the native HRESULT is hidden, and a failing one is thrown as
    ''' COMException. This applies to every Sub in these interfaces.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetParent(<Out(), MarshalAs(UnmanagedType.Interface)> ByRef parent As IShellItemNative)

    ''' <summary>
    ''' The callee allocates the returned string. The LPWStr marshaler copies it and frees the
    ''' native memory.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetDisplayName(<[In]()> format As ShellNative.DisplayNameFormat, <MarshalAs(UnmanagedType.LPWStr)> ByRef name As String) As ComResult

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetAttributes(<[In]()> mask As ShellNative.AttributeMask, ByRef attributes As ShellNative.AttributeMask)

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function Compare(<[In](), MarshalAs(UnmanagedType.Interface)> other As IShellItemNative, <[In]()> flags As CompareFlags, ByRef order As Integer) As ComResult
End Interface

<ComImport(), Guid("B4DB1657-70D7-485E-8E3E-6FCB5A5C1802"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IConnectionBase
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function Connect(<[In]()> owner As IntPtr) As Integer
End Interface

''' <summary>
''' COM interop does not place inherited members in a derived vtable. Connect is therefore
''' redeclared with Shadows so it holds the first slot after IUnknown, as it does in
''' IConnectionBase.
''' </summary>
<ComImport(), Guid("42F85136-DB7E-439C-85F1-E4075D135FC8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemCollection
    Inherits IConnectionBase

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Function Connect(<[In]()> owner As IntPtr) As Integer

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Register(<[In]()> count As UInteger, <[In](), MarshalAs(UnmanagedType.LPArray)> specs As IntPtr)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Remove(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Count(ByRef total As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub IndexOf(<[In](), MarshalAs(UnmanagedType.Interface)> item As IntPtr, ByRef index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub RemoveAt(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Insert(<[In]()> identifier As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub [Get](ByRef identifier As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Append(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Prepend(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Detach(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Attach(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> path As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Swap(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Move(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative, mode As ShellNative.ItemCompareMode)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetTag(<[In](), MarshalAs(UnmanagedType.LPWStr)> tag As String)

    ''' <summary>
    ''' UnmanagedType.Error passes errorCode as a 32-bit HRESULT value.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Fail(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Identify(<[In]()> ByRef id As Guid)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Clear()

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Adopt(<MarshalAs(UnmanagedType.Interface)> handle As IntPtr)
End Interface

''' <summary>
''' Every IItemCollection member is redeclared here in the same order, because the runtime ignores
''' inherited declarations when laying out this vtable. Any change to IItemCollection must be
''' repeated here.
''' </summary>
<ComImport(), Guid("D57C7288-D4AD-4768-BE02-9D969532D960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemCollectionExtended
    Inherits IItemCollection

    ''' <summary>
    ''' Connect is again redeclared first so it stays in the first slot after IUnknown.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Function Connect(<[In]()> owner As IntPtr) As Integer

    ''' <summary>
    ''' RegisterEx takes the slot that Register has in IItemCollection. ByRef passes the address of
    ''' specs rather than its value.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub RegisterEx(<[In]()> count As UInteger, <[In]()> ByRef specs As IntPtr)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Remove(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Count(ByRef total As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub IndexOf(<[In](), MarshalAs(UnmanagedType.Interface)> item As IntPtr, ByRef index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub RemoveAt(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Insert(<[In]()> identifier As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub [Get](ByRef identifier As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Append(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Prepend(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Detach(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Attach(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetPath(<[In](), MarshalAs(UnmanagedType.LPWStr)> path As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Swap(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Move(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative, mode As ShellNative.ItemCompareMode)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetTag(<[In](), MarshalAs(UnmanagedType.LPWStr)> tag As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Fail(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Identify(<[In]()> ByRef id As Guid)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Clear()

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Adopt(<MarshalAs(UnmanagedType.Interface)> handle As IntPtr)

    ''' <summary>
    ''' ReplaceEx and ReplaceAllEx follow all inherited slots, so new members belong after them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub ReplaceEx(<MarshalAs(UnmanagedType.Interface)> ByRef items As IItemList)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub ReplaceAllEx(<MarshalAs(UnmanagedType.Interface)> ByRef items As IItemList)
End Interface

''' <summary>
''' All members use PreserveSig. Callers must test each ComResult, because ByRef outputs are not
''' meaningful after a failure.
''' </summary>
<ComImport(), Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IItemList
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function BindToObject(<[In](), MarshalAs(UnmanagedType.Interface)> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    ''' <summary>
    ''' result is a raw interface pointer with no runtime wrapper, so the caller owns its reference
    ''' and must release it with Marshal.Release.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetItemAt(<[In]()> flags As Integer, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetItemById(<[In]()> ByRef key As IntPtr, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetAttributesOf(<[In]()> key As ShellNative.PropertyKeyRef, <[In]()> mask As ShellNative.AttributeMask, ByRef attributes As ShellNative.AttributeMask) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetCount(ByRef total As UInteger) As ComResult

    ''' <summary>
    ''' The item comes back as a runtime callable wrapper, so its reference is released through the
    ''' wrapper, not by hand.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function EnumItems(<[In]()> index As UInteger, <MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetEnumeration(<MarshalAs(UnmanagedType.Interface)> ByRef enumerator As IntPtr) As ComResult
End Interface
