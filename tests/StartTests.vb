Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices

Public Class StartTests
    ' The program starts through My.MyApplication: its main form must be the login window,
    ' built with the icon from its resources.
    <Fact>
    Public Sub StartOpensTheLoginWindowWithItsIcon()
        Dim app As New quadalor.My.MyApplication()
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(WindowsFormsApplicationBase).GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Dim main As Form = GetType(WindowsFormsApplicationBase).GetProperty("MainForm", flags).GetValue(app)
        Assert.IsType(Of quadalor.frmLogin)(main)
        Assert.NotNull(main.Icon)
    End Sub
End Class
