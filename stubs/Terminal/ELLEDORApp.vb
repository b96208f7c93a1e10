' Stand-in for the terminal COM library's application object (ELLEDORApp and its
' creatable class ELLEDORAppClass), fed by the terminal stand-in in Terminal.vb.

''' <summary>
''' The terminal's mode: in XML mode the quote and position objects send their data as XML.
''' </summary>
Public Class ELLEDORApp
    Public Sub SetModeXML(ByVal bXML As Boolean)
        Terminal.bModeXML = bXML
    End Sub
End Class

Public Class ELLEDORAppClass
    Inherits ELLEDORApp
End Class
