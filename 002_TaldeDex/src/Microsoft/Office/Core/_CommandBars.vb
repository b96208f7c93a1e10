Imports System.Collections
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
''' <summary>
''' Exposes the Office command bar collection for enumeration, default indexing by name or number,
''' and a search across every bar for one control.
''' </summary>
<ComImport()> _
<TypeIdentifier()> _
<Guid("000C0302-0000-0000-C000-000000000046")> _
Public Interface _CommandBars
    Inherits _IMsoDispObj
    Inherits IEnumerable

#Region "Methods"
    ''' <summary>
    ''' All four criteria are optional VARIANTs; any that are left out do not narrow the search. The
    ''' result is the matching control, cast to CommandBarControl.
    ''' </summary>
    <DispId(1610809352)> _
    Function FindControl(<InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Type As [Object], <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Id As [Object], <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Tag As [Object], <InAttribute(), OptionalAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Visible As [Object]) As <MarshalAs(UnmanagedType.Interface)> CommandBarControl
#End Region

    <DispId(0)> _
    Default ReadOnly Property Item(<InAttribute(), MarshalAs(UnmanagedType.Struct)> ByVal Index As [Object]) As <MarshalAs(UnmanagedType.Interface)> CommandBar

End Interface
End Namespace
