' Declares the shell property store COM interface, so that a COM object can be cast to it and its
' properties read or written by key. Methods are called by vtable slot, so their order must not
' change.
Imports System.Runtime.InteropServices
Imports WelviRa.NLibrary.NStructures

Namespace NLibrary.NInterfaces
<ComImport()> _
<Guid("886d8eeb-8cf2-4446-8d02-cdba1dbdcf99")> _
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IPropertyStore
    Function GetCount(ByRef cProps As UInteger) As UInteger
    Function GetAt(ByVal iProp As UInteger, ByRef pkey As SPropertyKey) As UInteger
    Function GetValue(ByRef key As SPropertyKey, ByRef pv As SPropertyVariant) As UInteger
    Function SetValue(ByRef key As SPropertyKey, ByRef pv As SPropertyVariant) As UInteger
    Function Commit() As UInteger
End Interface
End Namespace
