' Stand-in for the Microsoft HTML interop assembly (mshtml), which no registry here serves.
' It declares only the members frmLogin.GetWebImage calls; no browser engine stands behind them.
Namespace Global.mshtml
    Public Interface IHTMLControlElement
    End Interface
    Public Interface IHTMLControlRange
        Sub add(item As IHTMLControlElement)
        Function execCommand(cmdID As String, showUI As Boolean, value As Object) As Boolean
    End Interface
    Public Interface HTMLBody
        Function createControlRange() As Object
    End Interface
    Public Interface HTMLDocument
        ReadOnly Property body As HTMLBody
    End Interface
End Namespace
