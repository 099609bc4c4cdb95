' Lets an operator grant or remove permissions (Manutencao records) for the maintenance user whose
' id arrives in the CodUsuarioManutencao query-string item. On the first request it fills two list
' boxes: lstRecursos with the resources offered for that user, and lstRecursosUsuario with the
' permissions the user already has. The user id is written into lblCodUsuario, and the add and
' remove handlers later read it back from there with CInt. After each add or remove batch,
' AtualizarCombosRecursos reloads both lists from the BLL and clears Session("ObjUsuario").
' Failures are logged through the "LogInFile" log4net logger and shown in lblErro.
Imports System.Web.UI.WebControls
Imports log4net

Public Class UsuarioRecurso
    Inherits System.Web.UI.Page
    Protected objLog As ILog = LogManager.GetLogger("LogInFile")

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs)
        DynamicDataManager1.RegisterControl(DetailsView1)
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The lists are filled only on the first request; on postbacks the click handlers run
        ' after Load and read the lists as posted.
        If Not Page.IsPostBack Then
            Dim BllUsuario As New BLL.BllUsuarioManutencao
            Dim objUsuario As New VOL.EvimailContext.UsuarioManutencao
            Try
                ' CInt throws when CodUsuarioManutencao is not numeric, and a missing one (0) finds
                ' no user; the catch below only logs it and shows lblErro.
                objUsuario = BllUsuario.ObterDetalhesUsuario(CInt(Request.Item("CodUsuarioManutencao")))
                ' If the user lookup above throws, this line and the next are skipped, so both
                ' lists stay empty.
                CarregarListaRecursosDisponiveis(CInt(Request.Item("CodUsuarioManutencao")))
                CarregarListaRecursosUsuario(objUsuario)
            Catch ex As Exception
                objLog.Error("UsuarioRecurso.aspx(Page_Load): " & ex.Message)
                lblErro.Text = "Erro ao carregar página"
            End Try

            '-----------------------
            'OPERAÇÕES NA TELA
            '-----------------------
            Page.Title = "Evimail - Associar Permissões"
            ' objUsuario starts as a blank instance, so it is Nothing only when
            ' ObterDetalhesUsuario returns Nothing; after an exception the label is built from the
            ' blank instance's fields.
            If objUsuario IsNot Nothing Then lblUsuarioPermissao.Text = objUsuario.NomeUsuario & "(" & objUsuario.EmailUsuario & ")"

        End If
    End Sub

    ''' <summary>
    ''' Despite the name, this acts only on the items selected in lstRecursos.
    ''' </summary>
    Private Sub lnkBtnIncluirTodos_Click(sender As Object, e As EventArgs) Handles lnkBtnIncluirTodos.Click
        AdicionarTodosRecursos()
    End Sub

    Private Sub lnkBtnExcluirTodos_Click(sender As Object, e As EventArgs) Handles lnkBtnExcluirTodos.Click
        ExcluirTodosRecursos()
    End Sub

    ''' <summary>
    ''' Each permission's Manutencao supplies the item text (name) and value (CodManutencao);
    ''' ExcluirTodosRecursos parses that value back as the code to remove.
    ''' </summary>
    Private Sub CarregarListaRecursosUsuario(ByVal objUsuario As VOL.EvimailContext.UsuarioManutencao)
        lstRecursosUsuario.Items.Clear()
        For i As Int32 = 0 To objUsuario.Permissaos.Count - 1
            lstRecursosUsuario.Items.Add(New ListItem(objUsuario.Permissaos(i).Manutencao.NomeManutencao, objUsuario.Permissaos(i).Manutencao.CodManutencao))
        Next
        lstRecursosUsuario.DataBind()
    End Sub

    Private Sub CarregarListaRecursosDisponiveis(ByVal CodUsuario As Integer)
        Dim BllRecurso As New BLL.BllRecurso
        Dim objListaRecursos As New List(Of VOL.EvimailContext.Manutencao)
        ' This label is where the user id is kept between requests for the add, remove and refresh
        ' methods.
        lblCodUsuario.Text = CodUsuario

        Try
            objListaRecursos = BllRecurso.ListarRecursosDisponiveis(CodUsuario)
            lstRecursos.Items.Clear()
            For i As Int32 = 0 To objListaRecursos.Count - 1
                'add itens a lista
                lstRecursos.Items.Add(New ListItem(objListaRecursos(i).NomeManutencao, objListaRecursos(i).CodManutencao))
            Next
            lstRecursos.DataBind()
        Catch ex As Exception
            objLog.Error("usuario.aspx(CarregarListaRecursosDisponiveis): " & ex.Message)
            lblErro.Text = "Erro ao carregar recursos disponíveis!"
        End Try
    End Sub

    ''' <summary>
    ''' For user 12 with selected items of value 3 and 7, this makes two IncluirRecurso calls, with
    ''' (12,3) and (12,7). If one call throws, the earlier inclusions remain, the refresh is skipped
    ''' and lblErro shows the error. With nothing selected, the lists are simply reloaded.
    ''' </summary>
    Private Sub AdicionarTodosRecursos()
        Dim BllUsuarioManutencao As New BLL.BllUsuarioManutencao
        Dim objPermissao As VOL.EvimailContext.Permissao
        Try
            For i As Int32 = 0 To lstRecursos.Items.Count - 1
                If lstRecursos.Items(i).Selected Then
                    objPermissao = New VOL.EvimailContext.Permissao
                    objPermissao.CodUsuarioManutencao = CInt(lblCodUsuario.Text)
                    objPermissao.CodManutencao = CInt(lstRecursos.Items(i).Value)
                    BllUsuarioManutencao.IncluirRecurso(objPermissao)
                    lblErro.Text = "Dados atualizados com sucesso!"
                    objPermissao = Nothing
                End If
            Next
            AtualizarCombosRecursos(CInt(lblCodUsuario.Text))
        Catch ex As Exception
            objLog.Error("UsuarioRecurso.aspx(AdicionarTodosRecursos): " & ex.Message)
            lblErro.Text = "Erro ao adicionar recursos"
        End Try
    End Sub

    ''' <summary>
    ''' Both lists are reloaded from the BLL so that they show the state after the inclusions or
    ''' exclusions.
    ''' </summary>
    Private Sub AtualizarCombosRecursos(ByVal CodUsuario As Integer)
        Try
            Dim BllUsuario As New BLL.BllUsuarioManutencao
            Dim objUsuario As New VOL.EvimailContext.UsuarioManutencao

            objUsuario = BllUsuario.ObterDetalhesUsuario(CInt(lblCodUsuario.Text))
            CarregarListaRecursosUsuario(objUsuario)
            CarregarListaRecursosDisponiveis(CInt(lblCodUsuario.Text))

            'sobreescrever session
            Session("ObjUsuario") = Nothing
        Catch ex As Exception
            objLog.Error("UsuarioRecurso.aspx(AtualizarCombosRecursos): " & ex.Message)
            lblErro.Text = "Erro ao atualizar combos de recursos"
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors AdicionarTodosRecursos, but works over the selected items of lstRecursosUsuario and
    ''' calls ExcluirRecurso for each one.
    ''' </summary>
    Private Sub ExcluirTodosRecursos()
        Dim BllUsuarioManutencao As New BLL.BllUsuarioManutencao
        Dim objPermissao As VOL.EvimailContext.Permissao
        Try
            For i As Int32 = 0 To lstRecursosUsuario.Items.Count - 1
                If lstRecursosUsuario.Items(i).Selected Then
                    objPermissao = New VOL.EvimailContext.Permissao
                    objPermissao.CodUsuarioManutencao = CInt(lblCodUsuario.Text)
                    objPermissao.CodManutencao = CInt(lstRecursosUsuario.Items(i).Value)
                    BllUsuarioManutencao.ExcluirRecurso(objPermissao)
                    lblErro.Text = "Dados atualizados com sucesso!"
                    objPermissao = Nothing
                End If
            Next
            AtualizarCombosRecursos(CInt(lblCodUsuario.Text))
        Catch ex As Exception
            objLog.Error("UsuarioRecurso.aspx(ExcluirTodosRecursos): " & ex.Message)
            lblErro.Text = "Erro ao excluir recursos"
        End Try
    End Sub

End Class
