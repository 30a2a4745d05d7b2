Imports System.Runtime.InteropServices

Namespace NLibrary.NStructures
''' <summary>
''' Native property key: the property set's format id followed by the property id.
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure SPropertyKey
    Public fmtid As Guid
    Public pid As UInteger
End Structure
End Namespace
