' Handles a command bar button click. The handler receives the clicked control, and it can set
' CancelDefault to True to stop Office's built-in action.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Microsoft.Office.Core._CommandBarButtonEvents_ClickEventHandler")> _
Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(<InAttribute(), MarshalAs(UnmanagedType.Interface)> ByVal Ctrl As CommandBarButton, <InAttribute(), OutAttribute()> ByRef CancelDefault As Boolean)

End Namespace
