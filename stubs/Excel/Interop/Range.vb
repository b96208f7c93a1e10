' Stand-in for Excel's Range: a rectangle of one worksheet's cells. Setting Formula stores it in
' every cell and raises the application's SheetChange, as typing or code does in Excel.
Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Implements IEnumerable

        Private m_Sheet As _Worksheet
        Private m_nRow, m_nCol, m_nLastRow, m_nLastCol As Integer

        Friend Sub New(ByVal sheet As _Worksheet, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nLastRow As Integer, ByVal nLastCol As Integer)
            If nRow < 1 Or nCol < 1 Or nLastRow > _Worksheet.MaxRows Or nLastCol > _Worksheet.MaxColumns Then
                Throw New ArgumentOutOfRangeException("Range lies outside the sheet")
            End If
            m_Sheet = sheet
            m_nRow = nRow : m_nCol = nCol : m_nLastRow = nLastRow : m_nLastCol = nLastCol
        End Sub

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return DirectCast(m_Sheet, Worksheet)
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return m_nRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return m_nCol
            End Get
        End Property

        Public ReadOnly Property LastRow As Integer
            Get
                Return m_nLastRow
            End Get
        End Property

        Public ReadOnly Property LastColumn As Integer
            Get
                Return m_nLastCol
            End Get
        End Property

        ''' <summary>
        ''' A cell counted from this range's top left, by row and column, or by one row-major index.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Range
            Get
                Dim r As Integer, c As Integer
                If ColumnIndex Is Nothing OrElse TypeOf ColumnIndex Is System.Reflection.Missing Then
                    Dim nWidth As Integer = m_nLastCol - m_nCol + 1
                    r = (CInt(RowIndex) - 1) \ nWidth + 1
                    c = (CInt(RowIndex) - 1) Mod nWidth + 1
                Else
                    r = CInt(RowIndex) : c = CInt(ColumnIndex)
                End If
                Return New Range(m_Sheet, m_nRow + r - 1, m_nCol + c - 1, m_nRow + r - 1, m_nCol + c - 1)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Public Property Formula As Object
            Get
                ' Reads only the top-left cell, unlike Excel, which gives a two-dimensional array
                ' for a range of several cells.
                Dim c As Cell = m_Sheet.GetCell(m_nRow, m_nCol, False)
                Return If(c Is Nothing, "", c.Formula)
            End Get
            Set(ByVal value As Object)
                ' Every value is kept as a string: a constant such as 5 keeps the value "5", where
                ' Excel would store the number 5.
                Dim strFormula As String = If(value Is Nothing, "", CStr(value))
                For r As Integer = m_nRow To m_nLastRow
                    For col As Integer = m_nCol To m_nLastCol
                        Dim c As Cell = m_Sheet.GetCell(r, col, True)
                        c.Formula = strFormula
                        ' A formula's value is left for the host to work out; a constant is its own value.
                        c.Value = If(strFormula.StartsWith("="), Nothing, strFormula)
                        m_Sheet.Application.RtdEngine.OnFormula(m_Sheet, c)
                    Next
                Next
                m_Sheet.OnChange(Me, True)
            End Set
        End Property

        Public ReadOnly Property Value As Object
            Get
                ' Only the top-left cell is read, where Excel returns an array for several cells.
                Dim c As Cell = m_Sheet.GetCell(m_nRow, m_nCol, False)
                Return If(c Is Nothing, Nothing, c.Value)
            End Get
        End Property

        Public ReadOnly Property Text As String
            Get
                ' Only the value turned into a string, with no number format applied, unlike
                ' Excel's Text, which gives the cell's formatted display.
                Dim v As Object = Value
                Return If(v Is Nothing, "", CStr(v))
            End Get
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Dim c As Cell = m_Sheet.GetCell(m_nRow, m_nCol, False)
                Return If(c Is Nothing, XlHAlign.xlHAlignGeneral, c.HorizontalAlignment)
            End Get
            Set(ByVal value As Object)
                For r As Integer = m_nRow To m_nLastRow
                    For col As Integer = m_nCol To m_nLastCol
                        m_Sheet.GetCell(r, col, True).HorizontalAlignment = value
                    Next
                Next
                m_Sheet.OnChange(Me, False)
            End Set
        End Property

        ''' <summary>
        ''' The A1 address, "$A$1" or "$A$1:$F$20"; whole rows read "$5:$5".
        ''' </summary>
        Public ReadOnly Property Address(Optional ByVal RowAbsolute As Object = True, Optional ByVal ColumnAbsolute As Object = True, Optional ByVal ReferenceStyle As Object = XlReferenceStyle.xlA1, Optional ByVal External As Object = False, Optional ByVal RelativeTo As Object = Nothing) As String
            Get
                ' ReferenceStyle, External and RelativeTo are ignored, so the address is always in
                ' A1 style with no book or sheet name. In Excel, External:=True would add those
                ' names.
                Dim strRow As String = If(IsGiven(RowAbsolute) AndAlso Not CBool(RowAbsolute), "", "$")
                Dim strCol As String = If(IsGiven(ColumnAbsolute) AndAlso Not CBool(ColumnAbsolute), "", "$")
                If m_nCol = 1 And m_nLastCol = _Worksheet.MaxColumns Then
                    Return strRow & m_nRow & ":" & strRow & m_nLastRow
                End If
                Dim strFirst As String = strCol & ColumnName(m_nCol) & strRow & m_nRow
                If m_nRow = m_nLastRow And m_nCol = m_nLastCol Then Return strFirst
                Return strFirst & ":" & strCol & ColumnName(m_nLastCol) & strRow & m_nLastRow
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return New Range(m_Sheet, m_nRow, 1, m_nLastRow, _Worksheet.MaxColumns)
            End Get
        End Property

        Public ReadOnly Property Offset(Optional ByVal RowOffset As Object = 0, Optional ByVal ColumnOffset As Object = 0) As Range
            Get
                Dim r As Integer = If(IsGiven(RowOffset), CInt(RowOffset), 0)
                Dim c As Integer = If(IsGiven(ColumnOffset), CInt(ColumnOffset), 0)
                Return New Range(m_Sheet, m_nRow + r, m_nCol + c, m_nLastRow + r, m_nLastCol + c)
            End Get
        End Property

        ''' <summary>
        ''' Only the downward shift is kept: the cells at and below this range move down by its height.
        ''' </summary>
        Public Function Insert(Optional ByVal Shift As Object = Nothing, Optional ByVal CopyOrigin As Object = Nothing) As Object
            m_Sheet.InsertDown(Me)
            Return True
        End Function

        Public Function [Select]() As Object
            m_Sheet.Application.OnSelect(Me)
            Return True
        End Function

        ''' <summary>
        ''' Walks the cells row by row, as Excel's For Each does.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim cells As New List(Of Range)
            For r As Integer = m_nRow To m_nLastRow
                For c As Integer = m_nCol To m_nLastCol
                    cells.Add(New Range(m_Sheet, r, c, r, c))
                Next
            Next
            Return cells.GetEnumerator()
        End Function

        Public Shared Function ColumnName(ByVal nCol As Integer) As String
            Dim s As String = ""
            Do While nCol > 0
                s = ChrW(AscW("A"c) + (nCol - 1) Mod 26) & s
                nCol = (nCol - 1) \ 26
            Loop
            Return s
        End Function

        Private Shared Function IsGiven(ByVal o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is System.Reflection.Missing
        End Function

    End Class

End Namespace
