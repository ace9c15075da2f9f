' Declares stdcall entry points for buffer encryption and decryption in a native library loaded
' from a fixed path. Each returns success as a Boolean, and SetLastError lets callers read
' Marshal.GetLastWin32Error after a failure.
Imports System.Runtime.InteropServices

Friend Module DgDllImporter

    Private Const _DLL_NAME As String = "C:\DgDesktop\DgTools.dll"

    <DllImport(_DLL_NAME, EntryPoint:="DgEncryptBuffer", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Function DgDllEncryptBuffer(ByVal BufIn As IntPtr, ByRef BufOut As IntPtr, ByVal Size As Integer, ByVal Salt As IntPtr) As Boolean
    End Function

    <DllImport(_DLL_NAME, EntryPoint:="DgDecryptBuffer", SetLastError:=True, CallingConvention:=CallingConvention.StdCall)>
    Public Function DgDllDecryptBuffer(ByVal BufIn As IntPtr, ByRef BufOut As IntPtr, ByVal Size As Integer, ByVal Salt As IntPtr) As Boolean
    End Function

End Module
