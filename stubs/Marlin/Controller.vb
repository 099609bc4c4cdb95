' Stands in for the Marlin library's text-file helper (Marlin.Text.Controller): checks for a file,
' creates one and writes lines to it.
Imports System.IO

Namespace Marlin.Text
    Public Class Controller
        Private escritor As StreamWriter

        Public Function FileExists(ByVal path As String) As Boolean
            Return File.Exists(path)
        End Function

        Public Sub OpenNewFile(ByVal path As String)
            escritor = New StreamWriter(path, False)
        End Sub

        Public Sub WriteLine(ByVal text As String)
            escritor.WriteLine(text)
        End Sub

        Public Sub CloseFile()
            escritor.Close()
            escritor = Nothing
        End Sub
    End Class
End Namespace
