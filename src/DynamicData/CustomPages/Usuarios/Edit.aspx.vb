' Edits one record in a DetailsView and sends the user back to the table's list page after a
' cancel or a successful update. Page_Load sets the shared table field that every later handler
' reads to branch on the table or entity name. For the usuario entity, the fourth field is stamped
' with the current time on update, and its row is hidden on bind. Render buffers the finished page
' and swaps the English link texts for Portuguese ones.
Imports System.Web.UI
Imports System.ComponentModel.DataAnnotations
Imports System.Web.UI.WebControls
Imports System.Web.DynamicData


Partial Class UsuarioEdit
    Inherits System.Web.UI.Page

    Protected table As MetaTable

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        table = DetailsDataSource.GetTable()
        Title = table.DisplayName

    End Sub

    Protected Sub DetailsView1_ItemCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewCommandEventArgs)
        Dim Param As String

        If e.CommandName = "Cancel" Then
            Param = ObterSession()
            If Param <> "" Then
                ' Response.Redirect ends the response by default, so nothing after it runs.
                Response.Redirect(table.ListActionPath & "?" & Param)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        End If
    End Sub


    Private Sub DetailsView1_ItemUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewUpdateEventArgs) Handles DetailsView1.ItemUpdating

        ' e.Cancel stops the update before it reaches the data source.
        If Not ValidarDataAlteracao(table.EntityType.Name, e) Then
            e.Cancel = True
        End If
    End Sub

    Private Function ValidarDataAlteracao(ByVal NomeTabela As String, ByVal e As DetailsViewUpdateEventArgs) As Boolean
        Select Case NomeTabela.ToLower
            Case "usuario" : Return ValidarData(e)
            Case Else : Return True
        End Select
    End Function

    Private Sub DetailsView1_DataBound(sender As Object, e As System.EventArgs) Handles DetailsView1.DataBound
        EsconderColuna(table.EntityType.Name)
    End Sub

    Private Function ValidarData(ByVal e As DetailsViewUpdateEventArgs) As Boolean
        ' NewValues is positional here: index 3 is the fourth field, the same one whose row
        ' EsconderColuna hides, so the user never types it.
        e.NewValues(3) = DateTime.Now
        Return True
    End Function

    Public Sub EsconderColuna(ByVal NomeTabela As String)
        Select Case NomeTabela.ToLower
            ' Row index 3 matches NewValues(3) in ValidarData, so the hidden field is still sent
            ' on update.
            Case "usuario" : DetailsView1.Rows(3).Visible = False
            Case Else
        End Select
    End Sub

    Protected Sub DetailsView1_ItemUpdated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DetailsViewUpdatedEventArgs)
        If e.Exception Is Nothing OrElse e.ExceptionHandled Then
            Dim Param As String = ObterSession()
            If Param <> "" Then
                Response.Redirect(table.ListActionPath & "?" & Param)
            Else
                Response.Redirect(table.ListActionPath)
            End If
        Else
            ' A duplicate-key error on the IX_Usuarios index sets the usuarioExistente session
            ' flag to "1" and returns to the list instead of staying in edit mode.
            If e.Exception.Message.Substring(0, e.Exception.Message.IndexOf("IX_Usuarios") + "IX_Usuarios".Length) = "Cannot insert duplicate key row in object 'dbo.Usuarios' with unique index 'IX_Usuarios" Then
                Session("usuarioExistente") = "1"
                Response.Redirect(table.ListActionPath)
            Else
                ' Marking the error handled and keeping edit mode leaves the form open with the
                ' user's input.
                e.ExceptionHandled = True
                e.KeepInEditMode = True
            End If
        End If
    End Sub

    Private Function ObterSession() As String


        Select Case table.Name.ToLower()
            ' If the session has no CodContrato, this yields "CodContrato=" with an empty value.
            Case "produtos_contratos" : Return "CodContrato=" & Session("CodContrato")
            Case "centrocustos" : Return "CodContrato=" & Session("CodContrato")
            Case Else
                Return ""
        End Select

    End Function

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        Using htmlTW As New System.Web.UI.HtmlTextWriter(New System.IO.StringWriter())
            ' The whole page is rendered into a buffer first so its HTML can be rewritten before
            ' reaching the real writer.
            MyBase.Render(htmlTW)
            Dim html As String = htmlTW.InnerWriter.ToString()
            ' Every "Edit</a>" anywhere in the page is replaced, not only the DetailsView's own
            ' links.
            html = html.Replace("Edit</a>", "Editar</a>")
            html = html.Replace("Cancel</a>", "Cancelar</a>")
            writer.Write(html.Trim())
        End Using
    End Sub
End Class
