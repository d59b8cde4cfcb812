' Declares managed views of Windows Shell COM interfaces for shell items, the file dialog and its
' open form, and item arrays, so that runtime callable wrappers can call them through vtable
' slots. The declaration order of each interface fixes its slots after the three IUnknown slots,
' so reordering, inserting or removing a member sends every later call to the wrong native
' function. Methods marked PreserveSig return the raw HRESULT as ComResult or Integer for the
' caller to check; the others let the runtime turn a failing HRESULT into an exception. A chosen
' item comes back from the dialog as an IShellItemNative through GetResult, or several come back
' as an IShellItemArray that GetItemAt breaks into IShellItemNative objects.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid is the interface ID the runtime asks for with QueryInterface when a COM object is cast
''' to this type, so a wrong value makes the cast fail.
''' </summary>
<ComImport(), Guid("43826D1E-E718-42EE-BC55-A1E261C37BFE"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItemNative
    ''' <summary>
    ''' The handler comes back as a raw pointer rather than a wrapper, so the caller sees the
    ''' HRESULT directly and, by COM convention, owns one reference on any pointer it receives.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function BindToHandler(<[In]()> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, <Out(), MarshalAs(UnmanagedType.Interface)> ByRef result As IntPtr) As ComResult

    ''' <summary>
    ''' Without PreserveSig a failing HRESULT is raised as an exception, and the parent arrives
    ''' already wrapped as an IShellItemNative.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetParent(<Out(), MarshalAs(UnmanagedType.Interface)> ByRef parent As IShellItemNative)

    ''' <summary>
    ''' For an out LPWStr the marshaler copies the native wide string into a managed String and
    ''' frees the native buffer with the COM task allocator.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetDisplayName(<[In]()> format As ShellNative.DisplayNameFormat, <MarshalAs(UnmanagedType.LPWStr)> ByRef name As String) As ComResult

    ''' <summary>
    ''' The request mask and the returned value share the AttributeMask type, so the result can be
    ''' tested against the same flags that were asked for.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetAttributes(<[In]()> mask As ShellNative.AttributeMask, ByRef attributes As ShellNative.AttributeMask)

    ''' <summary>
    ''' The ordering is written through the ByRef argument, while the HRESULT is returned rather
    ''' than thrown.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function Compare(<[In](), MarshalAs(UnmanagedType.Interface)> other As IShellItemNative, <[In]()> flags As CompareFlags, ByRef order As Integer) As ComResult
End Interface

''' <summary>
''' Holds a single slot after IUnknown, Show, which IFileDialog and IFileOpenDialog must keep first
''' in their own vtables.
''' </summary>
<ComImport(), Guid("B4DB1657-70D7-485E-8E3E-6FCB5A5C1802"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IModalWindow
    ''' <summary>
    ''' Returns the HRESULT as a plain Integer, so a dialog closed without a choice reports a
    ''' failure code here instead of raising an exception.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function Show(<[In]()> owner As IntPtr) As Integer
End Interface

''' <summary>
''' COM interop does not place inherited members in a derived vtable. Show is therefore
''' redeclared with Shadows so it holds the first slot after IUnknown, as it does in
''' IModalWindow.
''' </summary>
<ComImport(), Guid("42F85136-DB7E-439C-85F1-E4075D135FC8"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IFileDialog
    Inherits IModalWindow

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Function Show(<[In]()> owner As IntPtr) As Integer

    ''' <summary>
    ''' specs is a pointer to count filter entries already laid out in native memory; that block
    ''' must stay valid for the whole call.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFileTypes(<[In]()> count As UInteger, <[In](), MarshalAs(UnmanagedType.LPArray)> specs As IntPtr)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFileTypeIndex(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetFileTypeIndex(ByRef index As UInteger)

    ''' <summary>
    ''' The cookie filled in here identifies the event subscription and is the value Unadvise needs
    ''' to end it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> events As IntPtr, ByRef cookie As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Unadvise(<[In]()> cookie As UInteger)

    ''' <summary>
    ''' SetOptions replaces the whole flag set, so a change that should keep existing options reads
    ''' them first with GetOptions and combines them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetOptions(<[In]()> options As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetOptions(ByRef options As ShellNative.ItemIdentifier)

    ''' <summary>
    ''' SetDefaultFolder only suggests a starting folder, whereas SetFolder below forces the folder
    ''' the dialog opens in.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetDefaultFolder(<[In](), MarshalAs(UnmanagedType.Interface)> folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFolder(<[In](), MarshalAs(UnmanagedType.Interface)> folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetFolder(<MarshalAs(UnmanagedType.Interface)> ByRef folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetCurrentSelection(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFileName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetOkButtonLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> text As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFileNameLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)

    ''' <summary>
    ''' Not PreserveSig, so calling it when the dialog holds no result raises an exception rather
    ''' than returning a code.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetResult(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub AddPlace(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative, placement As ShellNative.ItemCompareMode)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetDefaultExtension(<[In](), MarshalAs(UnmanagedType.LPWStr)> extension As String)

    ''' <summary>
    ''' The error code is marshaled as an HRESULT, and it is what the pending Show call returns once
    ''' the dialog closes.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub Close(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)

    ''' <summary>
    ''' The dialog keys its remembered state to this GUID; ClearClientData erases what was stored
    ''' under it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetClientGuid(<[In]()> ByRef id As Guid)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub ClearClientData()

    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub SetFilter(<MarshalAs(UnmanagedType.Interface)> filter As IntPtr)
End Interface

''' <summary>
''' Every IFileDialog member is redeclared here in the same order, because the runtime ignores
''' inherited declarations when laying out this vtable. Any change to IFileDialog must be
''' repeated here.
''' </summary>
<ComImport(), Guid("D57C7288-D4AD-4768-BE02-9D969532D960"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IFileOpenDialog
    Inherits IFileDialog

    ''' <summary>
    ''' Show is again redeclared first so it stays in the first slot after IUnknown.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Function Show(<[In]()> owner As IntPtr) As Integer

    ''' <summary>
    ''' SetFileTypes is redeclared in the slot it has in IFileDialog, but ByRef passes the address
    ''' of specs rather than its value.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFileTypes(<[In]()> count As UInteger, <[In]()> ByRef specs As IntPtr)

    ''' <summary>
    ''' Calls through an IFileOpenDialog reference bind to these redeclared members, not to the
    ''' IFileDialog ones, so parameter types and marshaling attributes here decide what is actually
    ''' sent.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFileTypeIndex(<[In]()> index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetFileTypeIndex(ByRef index As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Advise(<[In](), MarshalAs(UnmanagedType.Interface)> events As IntPtr, ByRef cookie As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Unadvise(<[In]()> cookie As UInteger)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetOptions(<[In]()> options As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetOptions(ByRef options As ShellNative.ItemIdentifier)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetDefaultFolder(<[In](), MarshalAs(UnmanagedType.Interface)> folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFolder(<[In](), MarshalAs(UnmanagedType.Interface)> folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetFolder(<MarshalAs(UnmanagedType.Interface)> ByRef folder As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetCurrentSelection(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFileName(<[In](), MarshalAs(UnmanagedType.LPWStr)> name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetFileName(<MarshalAs(UnmanagedType.LPWStr)> ByRef name As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetTitle(<[In](), MarshalAs(UnmanagedType.LPWStr)> title As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetOkButtonLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> text As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFileNameLabel(<[In](), MarshalAs(UnmanagedType.LPWStr)> label As String)

    ''' <summary>
    ''' Like its IFileDialog counterpart it throws when no result exists; GetResults below is the
    ''' form that returns every chosen item.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub GetResult(<MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub AddPlace(<[In](), MarshalAs(UnmanagedType.Interface)> item As IShellItemNative, placement As ShellNative.ItemCompareMode)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetDefaultExtension(<[In](), MarshalAs(UnmanagedType.LPWStr)> extension As String)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub Close(<MarshalAs(UnmanagedType.Error)> errorCode As Integer)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetClientGuid(<[In]()> ByRef id As Guid)

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub ClearClientData()

    <MethodImpl(MethodImplOptions.InternalCall)>
    Shadows Sub SetFilter(<MarshalAs(UnmanagedType.Interface)> filter As IntPtr)

    ''' <summary>
    ''' GetResults and GetSelectedItems follow all inherited slots, so new members belong after
    ''' them.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetResults(<MarshalAs(UnmanagedType.Interface)> ByRef items As IShellItemArray)

    ''' <summary>
    ''' Reports the items selected while the dialog is still open, whereas GetResults gives the
    ''' final choice after Show returns.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)>
    Sub GetSelectedItems(<MarshalAs(UnmanagedType.Interface)> ByRef items As IShellItemArray)
End Interface

''' <summary>
''' Every member here is PreserveSig, so each failure comes back as a ComResult and nothing is
''' raised by the runtime.
''' </summary>
<ComImport(), Guid("B63EA76D-1F85-456F-A19C-48159EFA858B"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
Friend Interface IShellItemArray
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function BindToHandler(<[In](), MarshalAs(UnmanagedType.Interface)> bindContext As IntPtr, <[In]()> ByRef handlerId As Guid, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetPropertyStore(<[In]()> flags As Integer, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetPropertyDescriptionList(<[In]()> ByRef key As IntPtr, <[In]()> ByRef interfaceId As Guid, ByRef result As IntPtr) As ComResult

    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetAttributes(<[In]()> key As ShellNative.PropertyKeyRef, <[In]()> mask As ShellNative.AttributeMask, ByRef attributes As ShellNative.AttributeMask) As ComResult

    ''' <summary>
    ''' Valid indexes for GetItemAt run from 0 to total minus 1; for example, a total of 3 allows
    ''' indexes 0, 1 and 2.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetCount(ByRef total As UInteger) As ComResult

    ''' <summary>
    ''' An index outside that range yields a failure ComResult, and item should not be used in that
    ''' case.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function GetItemAt(<[In]()> index As UInteger, <MarshalAs(UnmanagedType.Interface)> ByRef item As IShellItemNative) As ComResult

    ''' <summary>
    ''' The enumerator is returned as a raw pointer, so the caller owns its reference and must
    ''' release it itself.
    ''' </summary>
    <PreserveSig(), MethodImpl(MethodImplOptions.InternalCall)>
    Function EnumItems(<MarshalAs(UnmanagedType.Interface)> ByRef enumerator As IntPtr) As ComResult
End Interface
