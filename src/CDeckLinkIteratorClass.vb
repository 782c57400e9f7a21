' Declares the COM coclass behind the DeckLink device iterator. Next has no body because the
' runtime forwards each call to the COM object, which hands back successive IDeckLink devices.
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace Global.Decklink

<ComImport()> _
<TypeLibType(TypeLibTypeFlags.FCanCreate)> _
<ClassInterface(ClassInterfaceType.None)> _
<Guid("1F2E109A-8F4F-49E4-9203-135595CB6FA5")> _
Public Class CDeckLinkIteratorClass
    Implements IDeckLinkIterator, CDeckLinkIterator

    <MethodImpl(MethodImplOptions.InternalCall)> _
    Public Overridable Function [Next](<Out(), MarshalAs(UnmanagedType.Interface)> ByRef deckLinkInstance As IDeckLink) As Integer Implements IDeckLinkIterator.Next
    End Function

End Class

End Namespace
