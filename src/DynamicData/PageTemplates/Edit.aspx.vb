Imports System
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports System.Data.Linq.SqlClient
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Partial Class Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load and read by the DetailsView handlers, which run after Load on the same
    ''' postback, so they always see it filled.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs)
        table = DetailsDataSource.GetTable()
        Me.Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        ' Cancel goes back to the list for this table, adding whatever query string ObterSession
        ' builds.
        If e.CommandName = "Cancel" Then
            Dim parametros As String = ObterSession()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If

        End If
    End Sub

    Protected Sub DetailsView1_ItemUpdated(ByVal sender As Object, ByVal e As DetailsViewUpdatedEventArgs)
        ' True when the update succeeded or its exception was already handled. Only an unhandled
        ' exception reaches the Else branch.
        If Not (e.Exception IsNot Nothing AndAlso Not e.ExceptionHandled) Then
            Dim parametros As String = ObterSession()

            If parametros <> "" Then
                Response.Redirect(table.ListActionPath & "?" & parametros)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        Else
            ' Cuts the message just after the index name and compares that prefix to the
            ' duplicate-key text. A message that never names IX_Usuarios gets IndexOf -1, so the
            ' prefix is its first 10 characters, and it takes the other branch.
            If e.Exception.Message.Substring(0, e.Exception.Message.IndexOf("IX_Usuarios") + 11) = "Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios" Then
                Session("usuarioExistente") = "1"
                Response.Redirect(table.ListActionPath)
            Else
                ' Handling the exception stops it from being raised further, and the form stays in
                ' edit mode with the user's values.
                e.ExceptionHandled = True
                e.KeepInEditMode = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' For produtos_contratos or centrocustos, CodContrato 7 in session gives "CodContrato=7". An
    ''' unset session value concatenates as empty, giving "CodContrato=". Any other table gives "",
    ''' so the caller redirects without a query string.
    ''' </summary>
    Private Function ObterSession() As String

        Select Case table.Name.ToLower
            Case "produtos_contratos"
                Return "CodContrato=" & Session("CodContrato")
            Case "centrocustos"
                Return "CodContrato=" & Session("CodContrato")
            Case Else
                Return ""
        End Select


    End Function

    ''' <summary>
    ''' Renders the page into a string, then swaps the link captions before writing. Only text
    ''' directly followed by &lt;/a&gt; is replaced.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Using html As New HtmlTextWriter(New StringWriter())
            MyBase.Render(html)
            Dim htmlText As String = html.InnerWriter.ToString()
            htmlText = htmlText.Replace("Edit</a>", "Editar</a>")
            htmlText = htmlText.Replace("Cancel</a>", "Cancelar</a>")
            writer.Write(htmlText.Trim())
        End Using
    End Sub
End Class
