' Stand-in for Excel's Application object: one workbook of one sheet, the selection, the command
' bars the host hands in, and the workbook and sheet events the add-in handles.
Namespace Microsoft.Office.Interop.Excel

    Public Class Application

        Public Event WorkbookActivate(ByVal Wb As Workbook)
        Public Event SheetActivate(ByVal Sh As Object)
        Public Event SheetSelectionChange(ByVal Sh As Object, ByVal Target As Range)
        Public Event SheetChange(ByVal Sh As Object, ByVal Target As Range)

        Private m_Workbook As Workbook
        Private m_Selection As Range
        Private m_RTD As New RTD
        Friend ReadOnly RtdEngine As New RtdEngine(Me)

        Public Sub New()
            m_Workbook = New Workbook(Me)
            m_Selection = m_Workbook.ActiveSheet.Cells(1, 1)
        End Sub

        ''' <summary>
        ''' The host sets this to the command bars it shows; the add-in reaches them late-bound.
        ''' </summary>
        Public Property CommandBars As Object

        ''' <summary>
        ''' The host sets this to create a class by its ProgId, as CreateObject does: the RTD servers
        ''' that =RTD() formulas name.
        ''' </summary>
        Public Property ProgIdFactory As Func(Of String, Object)

        ''' <summary>
        ''' Terminates the RTD servers, as closing the workbook does.
        ''' </summary>
        Public Sub CloseRtdServers()
            RtdEngine.TerminateAll()
        End Sub

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return m_Workbook
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return m_Workbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return m_Selection
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return m_Selection.Cells(1, 1)
            End Get
        End Property

        Public ReadOnly Property RTD As RTD
            Get
                Return m_RTD
            End Get
        End Property

        Friend Sub OnSelect(ByVal Target As Range)
            m_Selection = Target
            RaiseEvent SheetSelectionChange(Target.Worksheet, Target)
        End Sub

        Friend Sub OnSheetChange(ByVal Target As Range)
            RaiseEvent SheetChange(Target.Worksheet, Target)
        End Sub

    End Class

    Public Class Workbook

        Private m_Sheet As Worksheet

        Friend Sub New(ByVal app As Application)
            m_Sheet = New Worksheet(app)
        End Sub

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return m_Sheet
            End Get
        End Property

    End Class

End Namespace
