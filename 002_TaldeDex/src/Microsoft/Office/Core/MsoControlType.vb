' Lists Office command bar control kinds with explicit integer values. The TypeIdentifier
' attribute ties the enum to the Office type by library GUID and name. Values cross COM as plain
' integers, so none may be renumbered or reordered. It is meant for the Type argument of
' CommandBarControls.Add.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Core
<TypeIdentifier("2df8d04c-5bfa-101b-bde5-00aa0044de52", "Microsoft.Office.Core.MsoControlType")> _
Public Enum MsoControlType As Integer
    msoControlCustom = 0
    msoControlButton = 1
    msoControlEdit = 2
    msoControlDropdown = 3
    msoControlComboBox = 4
    msoControlButtonDropdown = 5
    msoControlSplitDropdown = 6
    msoControlOCXDropdown = 7
    msoControlGenericDropdown = 8
    msoControlGraphicDropdown = 9
    msoControlPopup = 10
    msoControlGraphicPopup = 11
    msoControlButtonPopup = 12
    msoControlSplitButtonPopup = 13
    msoControlSplitButtonMRUPopup = 14
    msoControlLabel = 15
    msoControlExpandingGrid = 16
    msoControlSplitExpandingGrid = 17
    msoControlGrid = 18
    msoControlGauge = 19
    msoControlGraphicCombo = 20
    msoControlPane = 21
    msoControlActiveX = 22
    msoControlSpinner = 23
    msoControlLabelEx = 24
    msoControlWorkPane = 25
    msoControlAutoCompleteCombo = 26
End Enum
End Namespace
