' Wraps an Office command bar's control list as a COM interface. It can be enumerated, indexed and
' extended. Each returned control comes back as CommandBarControl. Calls are routed by the DispId
' values, so these values must match the Office type library exactly.
Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<ComImport()> _
<Guid("000C0306-0000-0000-C000-000000000046")> _
<TypeIdentifier()> _
Public Interface CommandBarControls
    Inherits _IMsoDispObj
    Inherits IEnumerable

#Region "Methods"
    ''' <summary>
    ''' Arguments left out arrive as Nothing, which is marshalled as a missing optional argument.
    ''' Office then applies its defaults. The new control is returned for further setup.
    ''' </summary>
    <DispId(1610809344)> _
    Function Add(<InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Type As [Object] = Nothing, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Id As [Object] = Nothing, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Parameter As [Object] = Nothing, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Before As [Object] = Nothing, <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> Optional ByVal Temporary As [Object] = Nothing) As <MarshalAs(UnmanagedType.Interface)> CommandBarControl
#End Region

    ''' <summary>
    ''' DispId 0 makes this the default member, so both controls(i) and controls.Item(i) go through
    ''' it. Index is passed as a VARIANT, so it can be a number or a string.
    ''' </summary>
    <DispId(0)> _
    Default ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Index As [Object]) As <MarshalAs(UnmanagedType.Interface)> CommandBarControl

End Interface
End Namespace
