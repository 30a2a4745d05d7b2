Imports System.Runtime.InteropServices
Imports WelviRa.NLibrary.NEnums

Namespace NLibrary.NStructures
''' <summary>
''' Native property value: the type code and three reserved words, then the value union, which is
''' two pointers wide (16 bytes on 32-bit, 24 on 64-bit, as natively).
''' </summary>
<StructLayout(LayoutKind.Sequential)>
Public Structure SPropertyVariant
    Public vt As EVarType
    Public wReserved1 As UShort
    Public wReserved2 As UShort
    Public wReserved3 As UShort
    Public p As IntPtr
    Public p2 As IntPtr
End Structure
End Namespace
