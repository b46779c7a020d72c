' Stand-in for the Windows Script Host's WScript.Shell object, compiled in where it is not there.
' CreateObject("WScript.Shell") finds this class by its ProgId.
<System.Runtime.InteropServices.ProgId("WScript.Shell")>
Public Class WScriptShell
    ''' <summary>
    ''' Starts the command line's program with the rest of the line as its arguments, without waiting.
    ''' </summary>
    Public Sub Run(command As String)
        Dim parts() As String = command.Split(New Char() {" "c}, 2)
        Process.Start(parts(0), If(parts.Length > 1, parts(1), ""))
    End Sub
End Class
