' Stand-in for Excel's interop enums: the values the add-in passes, as Excel numbers them.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignRight = -4152
    End Enum

    Public Enum XlDirection
        xlDown = -4121
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

End Namespace
