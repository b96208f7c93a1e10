Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
''' <summary>
''' A menu item; Office raises Click when the user picks it.
''' </summary>
<ComImport()> _
<Guid("000C030E-0000-0000-C000-000000000046")> _
<TypeIdentifier()> _
Public Interface CommandBarButton
    Inherits CommandBarControl

    <DispId(1610874880)> _
    Property BeginGroup() As Boolean

    <DispId(1610874883)> _
    Property Caption() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1610874894)> _
    Property Enabled() As Boolean

    <DispId(1610874915)> _
    Property Tag() As <MarshalAs(UnmanagedType.BStr)> String

    Event Click As _CommandBarButtonEvents_ClickEventHandler

End Interface
End Namespace
