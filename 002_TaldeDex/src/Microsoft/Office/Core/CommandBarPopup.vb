' Extends a command bar control with a caption, a tag and its own Controls list, so popup menus
' can hold nested controls reached by the same collection interface.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<ComImport()> _
<Guid("000C030A-0000-0000-C000-000000000046")> _
<TypeIdentifier()> _
Public Interface CommandBarPopup
    Inherits CommandBarControl

    <DispId(1610874883)> _
    Property Caption() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1610874915)> _
    Property Tag() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1610940417)> _
    ReadOnly Property Controls() As <MarshalAs(UnmanagedType.Interface)> CommandBarControls

End Interface
End Namespace
