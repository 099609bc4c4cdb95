' Dynamic Data edit page for a table record, with extra handling for "servico" rows. Page_Load
' resolves the MetaTable that the later DetailsView events use. On cancel or a successful update,
' it redirects to the table's list page, adding CodContrato from the session for two tables. For
' "servico", it hides two rows and stamps one new value with the current time before saving. A
' duplicate-key error on the Usuarios index sets a session flag and returns to the list; other
' update errors keep the form in edit mode. The rendered HTML has its Edit and Cancel link texts
' translated to Portuguese.
Imports System.Web.DynamicData
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class servicoEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' This is assigned in Page_Load, before the DetailsView command, update and DataBound events
    ''' that read it.
    ''' </summary>
    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = DetailsDataSource.GetTable()
        Title = table.DisplayName
    End Sub

    Protected Sub DetailsView1_ItemCommand(sender As Object, e As DetailsViewCommandEventArgs)
        If (e.CommandName = "Cancel") Then
            ' Após cancelar, voltar para a página de listagem
            Dim strSession As String = ObterSession()

            If strSession <> "" Then
                Response.Redirect(table.ListActionPath & "?" & strSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub

    Private Sub DetailsView1_ItemUpdating(sender As Object, e As DetailsViewUpdateEventArgs) Handles DetailsView1.ItemUpdating
        If Not ValidarDataAlteracao(table.EntityType.Name, e) Then
            e.Cancel = True
        End If
    End Sub

    Private Function ValidarDataAlteracao(ByVal NomeTabela As String, e As DetailsViewUpdateEventArgs) As Boolean
        ' Only "servico" is checked; every other table passes and its update goes ahead.
        ValidarDataAlteracao = True

        Select Case NomeTabela.ToLower
            Case "servico"
                ValidarDataAlteracao = ValidarData(e)
        End Select
    End Function

    Private Sub DetailsView1_DataBound(sender As Object, e As EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    Private Function ValidarData(e As DetailsViewUpdateEventArgs) As Boolean
        ' The value at position 5 of NewValues is replaced with the server time, whatever was
        ' posted for it. The function never cancels the update.
        e.NewValues(5) = System.DateTime.Now
        ValidarData = True
    End Function

    Public Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            Case "servico"
                ' Rows are hidden by position, so adding or reordering fields changes which rows
                ' disappear.
                DetailsView1.Rows(4).Visible = False 'campo dataalteracao
                DetailsView1.Rows(5).Visible = False 'campo cod usuario
            Case Else
        End Select
    End Sub

    Protected Sub DetailsView1_ItemUpdated(sender As Object, e As DetailsViewUpdatedEventArgs)
        'Trata o retorno do update (sucesso ou insucesso)
        Dim retorno As Integer
        If e.Exception IsNot Nothing AndAlso Not e.ExceptionHandled Then
            retorno = 0
        Else
            retorno = 1
        End If

        ' The Integer is used as a Boolean: 1 redirects, 0 handles the error below.
        If retorno Then
            ' After an update, go back to the list page
            Dim strSession As String = ObterSession()

            If strSession <> "" Then
                Response.Redirect(table.ListActionPath & "?" & strSession)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        Else
            ' If "IX_Usuarios" is absent, IndexOf gives -1 and the prefix has length 10 (-1 + 11),
            ' so nothing matches and the page stays in edit mode with what was typed.
            If e.Exception.Message.Substring(0, e.Exception.Message.IndexOf("IX_Usuarios") + "IX_Usuarios".Length) = "Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios" Then
                ' The list page is reached without the CodContrato query that ObterSession would
                ' add.
                Session("usuarioExistente") = "1"
                Response.Redirect(table.ListActionPath)
            Else
                ' Marking the exception handled stops it from being rethrown, and the user keeps
                ' the values they typed.
                e.ExceptionHandled = True
                e.KeepInEditMode = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' For table "produtos_contratos" with Session("CodContrato") = 42, this returns
    ''' "CodContrato=42", and the redirect goes to ListActionPath?CodContrato=42.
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

    Protected Overrides Sub Render(writer As System.Web.UI.HtmlTextWriter)
        ' The page is rendered into a string buffer first, so the link text can be rewritten
        ' before it is sent. Any link text ending in "Edit" or "Cancel" is changed as well.
        Using tw As New HtmlTextWriter(New System.IO.StringWriter())
            MyBase.Render(tw)
            Dim html As String = tw.InnerWriter.ToString()
            html = html.Replace("Edit</a>", "Editar</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")

            writer.Write(html.Trim())
        End Using
    End Sub
End Class
