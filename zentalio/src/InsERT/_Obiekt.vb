' Declares an embedded COM interop interface, identified by its GUID, that extends _GTA.
Imports zentalio
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace Global.InsERT
<ComImport> _
<Guid("BA076A35-78AF-4343-8511-14AEEAB126F9")> _
<DefaultMember("Identyfikator")> _
<TypeIdentifier> _
Public Interface _Obiekt
    Inherits _GTA

    ''' <summary>
    ''' DispId 0 makes this the default property, and its VARIANT result arrives as Object.
    ''' </summary>
    <DispId(0)> ReadOnly Property Identyfikator() As <MarshalAs(UnmanagedType.Struct)> Object
End Interface
End Namespace
