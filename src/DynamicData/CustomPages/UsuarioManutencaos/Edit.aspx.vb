Imports System.Web.UI.WebControls
Imports System.Web.DynamicData

Partial Public Class UsuarioManutencaoEdit
    Inherits System.Web.UI.Page

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Registering the details view in Init lets Dynamic Data build its fields from the table
        ' metadata before load.
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' table is set on every request, so the command and update handlers, which run after load,
        ' can use it.
        table = Me.DetailsDataSource.GetTable()
        Me.Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        ' Cancel returns to the table's list, adding the contract filter from session when
        ' ObterSession gives one.
        If e.CommandName = DataControlCommands.CancelCommandName Then
            Dim varSession As String = ObterSession()
            If varSession <> "" Then
                Response.Redirect(table.ListActionPath & "?" & varSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If


        End If
    End Sub

    Protected Sub DetailsView1_ItemUpdated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewUpdatedEventArgs)
        ' A successful update, or an error that another handler already marked as handled, goes
        ' back to the list in the same way as Cancel.
        If e.Exception Is Nothing OrElse e.ExceptionHandled Then
            Dim varSession As String = ObterSession()
            If varSession <> "" Then
                Response.Redirect(table.ListActionPath & "?" & varSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If

        Else
            ' The message is cut just after the first IX_Usuarios and compared with the
            ' duplicate-key text. Only that unique-index violation sets the usuarioExistente flag,
            ' which the Usuarios list page reads to show its login warning.
            If e.Exception.Message.Substring(0, e.Exception.Message.IndexOf("IX_Usuarios") + "IX_Usuarios".Length) = "Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios" Then
                Session("usuarioExistente") = "1"
                Response.Redirect(table.ListActionPath)
            Else
                ' Any other error is marked as handled and the form stays in edit mode, so the
                ' typed values are kept.
                e.ExceptionHandled = True
                e.KeepInEditMode = True
            End If
        End If
    End Sub

    Private Function ObterSession() As String
        ' Redirecionar para a listagem retornado a sessão da atual tela
        Select Case table.Name.ToLower
            Case "produtos_contratos"
                Return "CodContrato=" & Session("CodContrato")

            Case "centrocustos"
                Return "CodContrato=" & Session("CodContrato")

            Case Else
                Return ""
        End Select
    End Function


    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' The page renders into a buffered writer first, so the whole markup can be changed as one
        ' string before it reaches the response.
        Using htmlWriter As New System.Web.UI.HtmlTextWriter(New System.IO.StringWriter())
            ' Gera o conteúdo normalmente, mas guarda tudo no objeto htmlWriter
            MyBase.Render(htmlWriter)

            ' Pegar e mudar as strings para português
            Dim html As String = htmlWriter.InnerWriter.ToString()
            ' Only a caption directly followed by a closing anchor is translated, so the same
            ' words elsewhere in the page are left unchanged.
            html = html.Replace("Edit</a>", "Editar</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")

            ' Jogar de volta no writer para gerar na tela o código já com as alterações
            writer.Write(html.Trim())
        End Using
    End Sub



End Class
