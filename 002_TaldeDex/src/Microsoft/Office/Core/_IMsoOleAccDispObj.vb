Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
''' <summary>
''' Base of Office's bars and controls; the add-in calls none of its own members.
''' </summary>
<ComImport()> _
<TypeIdentifier()> _
<Guid("000C0301-0000-0000-C000-000000000046")> _
Public Interface _IMsoOleAccDispObj
    Inherits _IMsoDispObj

End Interface
End Namespace
