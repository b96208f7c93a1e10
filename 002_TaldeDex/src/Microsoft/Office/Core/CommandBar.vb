' Exposes an Office command bar to .NET as a COM interface matched by GUID, so its Controls list
' can be reached by dispatch ID.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<ComImport()> _
<TypeIdentifier()> _
<Guid("000C0304-0000-0000-C000-000000000046")> _
Public Interface CommandBar
    Inherits _IMsoOleAccDispObj

    <DispId(1610874883)> _
    ReadOnly Property Controls() As <MarshalAs(UnmanagedType.Interface)> CommandBarControls

End Interface
End Namespace
