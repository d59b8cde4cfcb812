Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles

Namespace OLE

    ''' <summary>
    ''' kernel32 functions. Off Windows they bind to the stand-in built from stubs/kernel32.
    ''' </summary>
    Friend NotInheritable Class NativeMethods

        ''' <summary>
        ''' SetLastError saves the failure code for Marshal.GetLastWin32Error. CharSet.Unicode binds
        ''' to CreateFileW. On failure, the returned handle reports IsInvalid.
        ''' </summary>
        <DllImport("kernel32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
        Friend Shared Function CreateFile(ByVal lpFileName As String,
                                          ByVal dwDesiredAccess As NativeConstants.EFileAccess,
                                          ByVal dwShareMode As NativeConstants.EFileShare,
                                          ByVal lpSecurityAttributes As IntPtr,
                                          ByVal dwCreationDisposition As NativeConstants.ECreationDisposition,
                                          ByVal dwFlagsAndAttributes As NativeConstants.EFileAttributes,
                                          ByVal hTemplateFile As IntPtr) As SafeFileHandle
        End Function

        ''' <summary>
        ''' This returns the thread's last error code as kernel32 holds it when called. That is the
        ''' code of whichever native call ran last on the thread.
        ''' </summary>
        <DllImport("kernel32.dll")>
        Friend Shared Function GetLastError() As UInteger
        End Function

    End Class

End Namespace
