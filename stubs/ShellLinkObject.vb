' Stand-in for the Windows Shell's link object, compiled into the program only when it is not
' built on Windows. It keeps what is set, and Save writes it as plain text (target, arguments,
' hotkey) to the given file. Members nobody calls throw NotImplementedException.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text
Imports WelviRa.NLibrary.NInterfaces

<ProgId("lnkfile")>
Public Class ShellLinkObject
    Implements IShellLink, IPersistFile

    Private _path As String
    Private _arguments As String
    Private _hotkey As Short

    ''' <summary>
    ''' Keeps only the string, while the Shell's link object also turns the path into an item ID
    ''' list; both return 0 for success.
    ''' </summary>
    Public Function SetPath(ByVal pszFile As String) As UInteger Implements IShellLink.SetPath
        _path = pszFile
        Return 0
    End Function

    Public Function SetArguments(ByVal pszArgs As String) As UInteger Implements IShellLink.SetArguments
        _arguments = pszArgs
        Return 0
    End Function

    Public Function SetHotkey(ByVal wHotkey As Short) As UInteger Implements IShellLink.SetHotkey
        _hotkey = wHotkey
        Return 0
    End Function

    ' Under Mono with MONO_IOMAP a relative folder name with backslashes is created as one name,
    ' while file calls split it, so Save makes the folder that the file lands in.
    Public Sub Save(ByVal pszFileName As String, ByVal fRemember As Boolean) Implements IPersistFile.Save
        Dim lFile As New IO.FileInfo(pszFileName)
        lFile.Directory.Create()
        ' Writes plain text lines and ignores fRemember, whereas the Shell's link object writes
        ' the binary shortcut format and, when fRemember is True, takes the name as its current
        ' file.
        IO.File.WriteAllLines(lFile.FullName, {"Target=" & _path, "Arguments=" & _arguments, "Hotkey=" & _hotkey})
    End Sub

    ''' <summary>
    ''' This getter, like every member below, throws here, while the Shell's link object implements
    ''' them all.
    ''' </summary>
    Public Function GetPath(ByVal pszFile As StringBuilder, ByVal cch As Integer, ByRef pfd As IntPtr, ByVal fFlags As IntPtr) As UInteger Implements IShellLink.GetPath
        Throw New NotImplementedException()
    End Function

    Public Function GetIDList(ByRef ppidl As IntPtr) As UInteger Implements IShellLink.GetIDList
        Throw New NotImplementedException()
    End Function

    Public Function SetIDList(ByVal pidl As IntPtr) As UInteger Implements IShellLink.SetIDList
        Throw New NotImplementedException()
    End Function

    Public Function GetDescription(ByVal pszName As StringBuilder, ByVal cch As Integer) As UInteger Implements IShellLink.GetDescription
        Throw New NotImplementedException()
    End Function

    Public Function SetDescription(ByVal pszName As String) As UInteger Implements IShellLink.SetDescription
        Throw New NotImplementedException()
    End Function

    Public Function GetWorkingDirectory(ByVal pszDir As StringBuilder, ByVal cch As Integer) As UInteger Implements IShellLink.GetWorkingDirectory
        Throw New NotImplementedException()
    End Function

    Public Function SetWorkingDirectory(ByVal pszDir As String) As UInteger Implements IShellLink.SetWorkingDirectory
        Throw New NotImplementedException()
    End Function

    Public Function GetArguments(ByVal pszArgs As StringBuilder, ByVal cch As Integer) As UInteger Implements IShellLink.GetArguments
        Throw New NotImplementedException()
    End Function

    Public Function GetHotkey(ByRef pwHotkey As Short) As UInteger Implements IShellLink.GetHotkey
        Throw New NotImplementedException()
    End Function

    Public Function GetShowCmd(ByRef piShowCmd As Integer) As UInteger Implements IShellLink.GetShowCmd
        Throw New NotImplementedException()
    End Function

    Public Function SetShowCmd(ByVal iShowCmd As Integer) As UInteger Implements IShellLink.SetShowCmd
        Throw New NotImplementedException()
    End Function

    Public Function GetIconLocation(ByVal pszIconPath As StringBuilder, ByVal cch As Integer, ByRef piIcon As Integer) As UInteger Implements IShellLink.GetIconLocation
        Throw New NotImplementedException()
    End Function

    Public Function SetIconLocation(ByVal pszIconPath As String, ByVal iIcon As Integer) As UInteger Implements IShellLink.SetIconLocation
        Throw New NotImplementedException()
    End Function

    Public Function SetRelativePath(ByVal pszPathRel As String, ByVal dwReserved As Integer) As UInteger Implements IShellLink.SetRelativePath
        Throw New NotImplementedException()
    End Function

    Public Function Resolve(ByVal hwnd As IntPtr, ByVal fFlags As UInteger) As UInteger Implements IShellLink.Resolve
        Throw New NotImplementedException()
    End Function

    Public Sub GetClassID(ByRef pClassID As Guid) Implements IPersistFile.GetClassID
        Throw New NotImplementedException()
    End Sub

    Public Function IsDirty() As Integer Implements IPersistFile.IsDirty
        Throw New NotImplementedException()
    End Function

    Public Sub Load(ByVal pszFileName As String, ByVal dwMode As Integer) Implements IPersistFile.Load
        Throw New NotImplementedException()
    End Sub

    Public Sub SaveCompleted(ByVal pszFileName As String) Implements IPersistFile.SaveCompleted
        Throw New NotImplementedException()
    End Sub

    Public Sub GetCurFile(ByRef ppszFileName As String) Implements IPersistFile.GetCurFile
        Throw New NotImplementedException()
    End Sub
End Class
