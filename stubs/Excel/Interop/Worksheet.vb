' Stand-in for Excel's worksheet: a sparse store of cells addressed in A1 style, with the ranges
' the add-in asks for (Range, Cells, UsedRange) and the row insertion it uses.
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Public Class _Worksheet

        Public Const MaxRows As Integer = 1048576
        Public Const MaxColumns As Integer = 16384

        ''' <summary>
        ''' Raised for every change of a cell's content or look, so a host view can redraw.
        ''' </summary>
        Public Event Changed(ByVal Target As Range)

        Private m_App As Application
        Private m_Cells As New Dictionary(Of Long, Cell)

        Friend Sub New(ByVal app As Application)
            m_App = app
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return m_App
            End Get
        End Property

        ''' <summary>
        ''' An A1 address such as "B2", "$A$1:$F$20" or "$5:$5"; a second address widens the range.
        ''' </summary>
        Public ReadOnly Property Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Get
                Dim r As Range = ParseAddress(CStr(Cell1))
                If Cell2 Is Nothing OrElse TypeOf Cell2 Is System.Reflection.Missing Then Return r
                Dim r2 As Range = ParseAddress(CStr(Cell2))
                Return New Range(Me, Math.Min(r.Row, r2.Row), Math.Min(r.Column, r2.Column), Math.Max(r.LastRow, r2.LastRow), Math.Max(r.LastColumn, r2.LastColumn))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns)
            End Get
        End Property

        ''' <summary>
        ''' The smallest rectangle holding every non-empty cell; A1 on an empty sheet.
        ''' </summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 As Integer = MaxRows, c1 As Integer = MaxColumns, r2 As Integer = 0, c2 As Integer = 0
                For Each kv As KeyValuePair(Of Long, Cell) In m_Cells
                    ' Only a non-empty formula counts here, whereas Excel's UsedRange also takes
                    ' in cells that hold nothing but formatting, such as an alignment.
                    If kv.Value.Formula <> "" Then
                        Dim r As Integer = CInt(kv.Key \ (MaxColumns + 1)), c As Integer = CInt(kv.Key Mod (MaxColumns + 1))
                        r1 = Math.Min(r1, r) : c1 = Math.Min(c1, c) : r2 = Math.Max(r2, r) : c2 = Math.Max(c2, c)
                    End If
                Next
                If r2 = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, r1, c1, r2, c2)
            End Get
        End Property

        Private Function ParseAddress(ByVal strAddress As String) As Range
            Dim parts() As String = strAddress.Replace("$", "").ToUpperInvariant().Split(":"c)
            If parts.Length > 2 Then Throw New ArgumentException("Bad address: " & strAddress)
            Dim r1, c1, r2, c2 As Integer
            ParseRef(parts(0), r1, c1, r2, c2)
            If parts.Length = 2 Then
                Dim e1, e2, e3, e4 As Integer
                ParseRef(parts(1), e1, e2, e3, e4)
                r1 = Math.Min(r1, e1) : c1 = Math.Min(c1, e2) : r2 = Math.Max(r2, e3) : c2 = Math.Max(c2, e4)
            End If
            Return New Range(Me, r1, c1, r2, c2)
        End Function

        ' One reference: "B2", or "B" (whole column), or "2" (whole row).
        Private Shared Sub ParseRef(ByVal strRef As String, ByRef r1 As Integer, ByRef c1 As Integer, ByRef r2 As Integer, ByRef c2 As Integer)
            Dim m As Match = Regex.Match(strRef.Trim(), "^([A-Z]{0,3})([0-9]{0,7})$")
            ' Anything but a cell, column or row reference throws here, so a defined name that
            ' Excel would resolve fails in this stub.
            If Not m.Success OrElse strRef.Trim() = "" Then Throw New ArgumentException("Bad address: " & strRef)
            Dim nCol As Integer = 0
            For Each ch As Char In m.Groups(1).Value
                nCol = nCol * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Dim nRow As Integer = If(m.Groups(2).Value = "", 0, CInt(m.Groups(2).Value))
            If nCol > MaxColumns Or nRow > MaxRows Or (m.Groups(2).Value <> "" And nRow = 0) Then Throw New ArgumentException("Bad address: " & strRef)
            r1 = If(nRow = 0, 1, nRow) : r2 = If(nRow = 0, MaxRows, nRow)
            c1 = If(nCol = 0, 1, nCol) : c2 = If(nCol = 0, MaxColumns, nCol)
        End Sub

        Friend Function GetCell(ByVal nRow As Integer, ByVal nCol As Integer, ByVal bCreate As Boolean) As Cell
            Dim key As Long = CLng(nRow) * (MaxColumns + 1) + nCol
            Dim c As Cell = Nothing
            If Not m_Cells.TryGetValue(key, c) AndAlso bCreate Then
                c = New Cell
                m_Cells(key) = c
            End If
            Return c
        End Function

        ''' <summary>
        ''' Moves every cell of the range's columns at or below its first row down by its height.
        ''' </summary>
        Friend Sub InsertDown(ByVal Target As Range)
            Dim nHeight As Integer = Target.LastRow - Target.Row + 1
            Dim moved As New Dictionary(Of Long, Cell)
            For Each kv As KeyValuePair(Of Long, Cell) In m_Cells
                Dim r As Integer = CInt(kv.Key \ (MaxColumns + 1)), c As Integer = CInt(kv.Key Mod (MaxColumns + 1))
                If r >= Target.Row AndAlso c >= Target.Column AndAlso c <= Target.LastColumn Then r += nHeight
                ' A cell pushed below the last row is silently dropped here, unlike Excel, which
                ' refuses an insert that would shift nonblank cells off the sheet; nor are the
                ' references in moved or other formulas adjusted, as Excel does.
                If r <= MaxRows Then moved(CLng(r) * (MaxColumns + 1) + c) = kv.Value
            Next
            m_Cells = moved
            RaiseEvent Changed(Target)
        End Sub

        Friend Sub OnChange(ByVal Target As Range, ByVal bContent As Boolean)
            RaiseEvent Changed(Target)
            If bContent Then m_App.OnSheetChange(Target)
        End Sub

    End Class

    Public Class Worksheet
        Inherits _Worksheet

        Friend Sub New(ByVal app As Application)
            MyBase.New(app)
        End Sub

    End Class

    Friend Class Cell
        Public Formula As String = ""
        Public Value As Object
        Public HorizontalAlignment As Object = XlHAlign.xlHAlignGeneral
    End Class

End Namespace
