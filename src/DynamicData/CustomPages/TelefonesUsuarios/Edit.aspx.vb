' Edits one record through a Dynamic Data DetailsView and redirects to the list page afterwards.
' Page_Load stores the MetaTable in `table` for the later handlers. For "telefonesusuario",
' position 3 of the new values gets the current time before the update, and rows 2, 3 and 6 are
' hidden after binding. A failed update either reports a duplicate user through a Session flag and
' redirects, or keeps the form open in edit mode. Cancel and a successful update pass a
' CodContrato query built from Session for the two table names ObterSession recognises.
Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData
Imports System.Web.Routing
Imports System.Web.Security
Partial Public Class TelefonesUsuarioEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Set in Page_Load and read by every later handler and by ObterSession.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        ' Registration lets the DynamicDataManager link the DetailsView to its data source and
        ' metadata.
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = DetailsDataSource.GetTable()
        Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As DetailsViewCommandEventArgs)

        ' Only Cancel is handled; Update goes through ItemUpdating and ItemUpdated.
        If e.CommandName = DataControlCommands.CancelCommandName Then
            Dim strSession As String
            strSession = ObterSession()
            If strSession <> "" Then
                Response.Redirect(table.ListActionPath + "?" + strSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Sub DetailsView1_ItemUpdating(ByVal sender As Object, ByVal e As DetailsViewUpdateEventArgs) Handles DetailsView1.ItemUpdating
        ' Cancelling here skips both the update and ItemUpdated, so no redirect happens.
        If Not ValidarDataAlteracao(table.EntityType.Name, e) Then
            e.Cancel = True
        End If
    End Sub

    Private Function ValidarDataAlteracao(ByVal NomeTabela As String, ByVal e As DetailsViewUpdateEventArgs) As Boolean
        'Tratamento feito para não dar erro de cast ao atualizar a modal quando o valor é convertido para DateTime
        Select Case NomeTabela.ToLower
            ' The entity type name is lowercased first, so the match ignores case.
            Case "telefonesusuario"
                Return ValidarData(e)
            Case Else
                Return True
        End Select
    End Function

    Private Sub DetailsView1_DataBound(sender As Object, e As System.EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    Private Function ValidarData(ByVal e As DetailsViewUpdateEventArgs) As Boolean
        'Tratamento feito para não dar erro de cast ao atualizar a modal quando o valor é convertido para DateTime
        e.NewValues(3) = DateTime.Now
        Return True
    End Function

    Public Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            Case "telefonesusuario"
                ' Row 3 is the one stamped in ValidarData.
                DetailsView1.Rows(2).Visible = False
                DetailsView1.Rows(3).Visible = False
                DetailsView1.Rows(6).Visible = False
            Case Else

        End Select
    End Sub

    Protected Sub DetailsView1_ItemUpdated(ByVal sender As Object, ByVal e As DetailsViewUpdatedEventArgs)
        Dim valor As Integer
        ' A handled exception still counts as success and leads to a redirect.
        If Not (e.Exception Is Nothing) AndAlso Not e.ExceptionHandled Then
            valor = 0
        Else
            valor = 1
        End If

        If valor <> 0 Then
            Dim strSession As String
            strSession = ObterSession()
            If strSession <> "" Then
                Response.Redirect(table.ListActionPath + "?" + strSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        Else
            ' The message is cut just after "IX_Usuarios" and compared with SQL Server's
            ' duplicate-key text. For example, "Cannot insert duplicate key row in object
            ' 'dbo.Usuarios' with unique index 'IX_Usuarios'. The duplicate..." matches, and the
            ' list page then receives the usuarioExistente flag.
            If e.Exception.Message.Substring(0, e.Exception.Message.IndexOf("IX_Usuarios") + "IX_Usuarios".Length) = "Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios" Then
                Session("usuarioExistente") = "1"
                Response.Redirect(table.ListActionPath)
            Else
                ' Marking the error handled suppresses the exception, and KeepInEditMode keeps the
                ' entered values on screen.
                e.ExceptionHandled = True
                e.KeepInEditMode = True
            End If
        End If
    End Sub

    Private Function ObterSession() As String
        ' If Session("CodContrato") is 12, the result is "CodContrato=12". Any other table name
        ' yields "", and the caller then redirects without a "?".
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
        ' The page is rendered into memory first so the link captions can be replaced before
        ' anything reaches the client.
        Using txtWriter As New HtmlTextWriter(New StringWriter())
            MyBase.Render(txtWriter)
            Dim html As String = txtWriter.InnerWriter.ToString()
            html = html.Replace("Edit</a>", "Editar</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")
            ' Trim removes leading and trailing whitespace from the entire page output.
            writer.Write(html.Trim())
        End Using
    End Sub

End Class
