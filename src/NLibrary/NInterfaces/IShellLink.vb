' Declares the shell link COM interface, so that a cast shell link object can have its target,
' arguments, working directory, icon, hotkey and description read or set. Getters fill a
' caller-supplied StringBuilder up to a character count, and setters take strings marshaled as
' wide-character pointers.
Imports System.Runtime.InteropServices
Imports System.Text

Namespace NLibrary.NInterfaces
''' <summary>
''' Calls go by vtable slot, so the declaration order must match the native interface exactly.
''' Reordering or inserting a member would invoke the wrong native method.
''' </summary>
<ComImport()>
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)>
<Guid("000214F9-0000-0000-C000-000000000046")>
Public Interface IShellLink
    ''' <summary>
    ''' cch is the buffer size in characters. The StringBuilder should be created with at least that
    ''' capacity, because the callee writes up to cch characters into it.
    ''' </summary>
    Function GetPath(<Out()> <MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As StringBuilder, ByVal cch As Integer, ByRef pfd As IntPtr, ByVal fFlags As IntPtr) As UInteger
    Function GetIDList(<Out()> ByRef ppidl As IntPtr) As UInteger
    Function SetIDList(ByVal pidl As IntPtr) As UInteger
    Function GetDescription(<Out()> <MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As StringBuilder, ByVal cch As Integer) As UInteger
    Function SetDescription(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszName As String) As UInteger
    Function GetWorkingDirectory(<Out()> <MarshalAs(UnmanagedType.LPWStr)> ByVal pszDir As StringBuilder, ByVal cch As Integer) As UInteger
    Function SetWorkingDirectory(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszDir As String) As UInteger
    Function GetArguments(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszArgs As StringBuilder, ByVal cch As Integer) As UInteger
    Function SetArguments(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszArgs As String) As UInteger
    Function GetHotkey(ByRef pwHotkey As Short) As UInteger
    Function SetHotkey(ByVal wHotkey As Short) As UInteger
    Function GetShowCmd(ByRef piShowCmd As Integer) As UInteger
    Function SetShowCmd(ByVal iShowCmd As Integer) As UInteger
    ''' <summary>
    ''' piIcon receives the index of the icon inside the file written to pszIconPath.
    ''' </summary>
    Function GetIconLocation(<Out()> <MarshalAs(UnmanagedType.LPWStr)> ByVal pszIconPath As StringBuilder, ByVal cch As Integer, ByRef piIcon As Integer) As UInteger
    Function SetIconLocation(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszIconPath As String, ByVal iIcon As Integer) As UInteger
    Function SetRelativePath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszPathRel As String, ByVal dwReserved As Integer) As UInteger
    Function Resolve(ByVal hwnd As IntPtr, ByVal fFlags As UInteger) As UInteger
    Function SetPath(<MarshalAs(UnmanagedType.LPWStr)> ByVal pszFile As String) As UInteger
End Interface
End Namespace
