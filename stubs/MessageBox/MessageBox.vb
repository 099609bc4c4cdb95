' Stands in for the MessageBox server control library (MessageBox.MessageBox): ShowMessage(text)
' makes the rendered page show the text in a JavaScript alert.
Imports System.Web.UI

Namespace MessageBox
    Public Class MessageBox
        Inherits Control

        Private ReadOnly mensagens As New List(Of String)

        Public Sub ShowMessage(ByVal text As String)
            mensagens.Add(text)
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            For Each m As String In mensagens
                Dim js As String = m.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "").Replace(vbLf, "\n").Replace("</", "<\/")
                writer.Write("<script type=""text/javascript"">alert('" & js & "');</script>")
            Next
        End Sub
    End Class
End Namespace
