Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports WelviRa.NLibrary.NInterfaces

Namespace NLibrary.NControllers
''' <summary>
''' A shortcut file, written through the Shell's link object ("lnkfile").
''' </summary>
Public Class ShellLink
    Implements IDisposable

#Region "Constructors"
    Public Sub New()
        ' CreateObject late-binds by ProgID, and the result is cast to IShellLink on assignment,
        ' so the constructor throws if the ProgID cannot be created or lacks that interface.
        _link = CreateObject("lnkfile")
    End Sub
#End Region

#Region "Functions"
    Public Sub mSaveTo(ByVal iFile As String)
        ' The same object must also implement IPersistFile, so set the path, arguments and hotkey
        ' before this call; True asks it to take iFile as its current file.
        CType(_link, IPersistFile).Save(iFile, True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The IsComObject check lets a managed object skip FinalReleaseComObject. Clearing the
        ' field makes a second Dispose do nothing, and any setter used after it throws
        ' NullReferenceException.
        If _link IsNot Nothing AndAlso Marshal.IsComObject(_link) Then Marshal.FinalReleaseComObject(_link)
        _link = Nothing
    End Sub
#End Region

#Region "Properties"
    Public WriteOnly Property pPath() As String
        Set(ByVal iValue As String)
            _link.SetPath(iValue)
        End Set
    End Property

    Public WriteOnly Property pArguments() As String
        Set(ByVal iValue As String)
            _link.SetArguments(iValue)
        End Set
    End Property

    Public WriteOnly Property pHotkey() As Short
        Set(ByVal iValue As Short)
            _link.SetHotkey(iValue)
        End Set
    End Property
#End Region

    Private _link As IShellLink
End Class
End Namespace
