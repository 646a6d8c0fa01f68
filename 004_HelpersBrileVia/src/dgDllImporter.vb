' Declares two native entry points, for encrypting and decrypting a buffer, in a DLL loaded from a
' fixed path. Both use stdcall and SetLastError, so Marshal.GetLastWin32Error can read a failure
' code.
Imports System.Runtime.InteropServices

Friend Module DgDllImporter

    ''' <summary>
    ''' The path is absolute; if the file is missing there, the first call throws
    ''' DllNotFoundException.
    ''' </summary>
    Private Const _DLL_NAME As String = "C:\DgDesktop\DgTools.dll"

    <DllImport(_DLL_NAME, CallingConvention:=CallingConvention.StdCall, SetLastError:=True, entrypoint:="DgEncryptBuffer")>
    Public Function DgDllEncryptBuffer(ByVal BufIn As IntPtr, ByRef BufOut As IntPtr, Size As Integer, Salt As IntPtr) As Boolean
    End Function

    <DllImport(_DLL_NAME, CallingConvention:=CallingConvention.StdCall, SetLastError:=True, entrypoint:="DgDecryptBuffer")>
    Public Function DgDllDecryptBuffer(ByVal BufIn As IntPtr, ByRef BufOut As IntPtr, Size As Integer, Salt As IntPtr) As Boolean
    End Function

End Module
