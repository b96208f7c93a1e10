Imports System.Runtime.InteropServices

Namespace TaldeDex
''' <summary>
''' COM-visible class, so callers outside .NET can create it by ProgId.
''' </summary>
<ProgId("TaldeDex.DragAndDropInfo"), Guid("69D1A44E-D6BB-454A-A64F-6B20C3E55D3C")> _
Public Class DragAndDropInfo
    ''' <summary>
    ''' Tag numbers found in the drag-and-drop string. Any other tag is ignored.
    ''' </summary>
    Public Const DDI_TAG_SYMB As Integer = 1
    Public Const DDI_TAG_UNDERLYING As Integer = 2
    Public Const DDI_TAG_ACCT As Integer = 3

    Public m_listAcct As New ArrayList
    Public m_listSymb As New ArrayList
    Public m_listUnderlying As New ArrayList

    Sub Clear()
        m_listSymb.Clear()
        m_listUnderlying.Clear()
        m_listAcct.Clear()
    End Sub

    ''' <summary>
    ''' Parses pairs of the form "tag=value" separated by "~". For example, "1=IBM~3=ACC1" adds IBM
    ''' to the symbol list and ACC1 to the account list. Values are trimmed. Results are appended,
    ''' including duplicates, so call Clear first to start fresh. Returns True once the string is
    ''' parsed.
    ''' </summary>
    Function DecodeFixString(ByVal strFix As String) As Boolean
        Dim iTag As Integer = 0
        Dim strVal As String = ""

        Dim colMatches As System.Text.RegularExpressions.MatchCollection
        colMatches = System.Text.RegularExpressions.Regex.Matches(strFix, "(\d+)\s*=([^~]*)", System.Text.RegularExpressions.RegexOptions.Compiled)

        For Each objMatch As System.Text.RegularExpressions.Match In colMatches
            If objMatch.Groups(1).Value.Length > 0 Then
                ' A digit run too large for Integer makes Parse throw.
                iTag = Integer.Parse(objMatch.Groups(1).Value)
                strVal = objMatch.Groups(2).Value.Trim
                Select Case iTag
                    Case DDI_TAG_SYMB
                        m_listSymb.Add(strVal)
                    Case DDI_TAG_UNDERLYING
                        m_listUnderlying.Add(strVal)
                    Case DDI_TAG_ACCT
                        m_listAcct.Add(strVal)
                End Select
            End If

        Next

        Return True
    End Function

End Class
End Namespace
