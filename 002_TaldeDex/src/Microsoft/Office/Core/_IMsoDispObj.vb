Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
''' <summary>
''' Base of Office's collection objects; the add-in calls none of its own members.
''' </summary>
<ComImport()> _
<TypeIdentifier()> _
<Guid("000C0300-0000-0000-C000-000000000046")> _
Public Interface _IMsoDispObj

End Interface
End Namespace
