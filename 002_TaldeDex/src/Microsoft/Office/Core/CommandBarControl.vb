' Lets .NET code delete an Office command bar control through COM, with the interface matched by
' GUID and the call routed by dispatch ID.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<ComImport()> _
<Guid("000C0308-0000-0000-C000-000000000046")> _
<TypeIdentifier()> _
Public Interface CommandBarControl
    Inherits _IMsoOleAccDispObj

#Region "Methods"
    <DispId(1610874887)> _
    Sub [Delete](<InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Temporary As [Object] = Nothing)
#End Region
End Interface
End Namespace
