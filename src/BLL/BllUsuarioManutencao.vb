Imports System.Data.Linq
Imports VOL.EvimailContext

Namespace Global.BLL
    ''' <summary>Maintenance users and their permissions.</summary>
    Public Class BllUsuarioManutencao

        ' A context that loads a user's Permissaos and their Manutencao with the user.
        Private Shared Function Contexto() As VOL.EvimailDataContext
            ' LoadWith makes the user's permissions and each permission's Manutencao arrive with
            ' the user, so later reads of Permissaos(i).Manutencao need no further queries.
            ' LoadOptions must be set before the context runs its first query.
            Dim db As New VOL.EvimailDataContext()
            Dim opcoes As New DataLoadOptions()
            opcoes.LoadWith(Of UsuarioManutencao)(Function(u) u.Permissaos)
            opcoes.LoadWith(Of Permissao)(Function(p) p.Manutencao)
            db.LoadOptions = opcoes
            Return db
        End Function

        ''' <summary>
        ''' Nothing when no user has this e-mail. Because EmailEmUso guards inserts and updates, at
        ''' most one match is expected.
        ''' </summary>
        Public Function ObterDetalhesUsuario(ByVal email As String) As UsuarioManutencao
            Return Contexto().UsuarioManutencaos.FirstOrDefault(Function(u) u.EmailUsuario = email)
        End Function

        ''' <summary>
        ''' Same eager-loaded lookup, by key.
        ''' </summary>
        Public Function ObterDetalhesUsuario(ByVal cod As Integer) As UsuarioManutencao
            Return Contexto().UsuarioManutencaos.FirstOrDefault(Function(u) u.CodUsuarioManutencao = cod)
        End Function

        ''' <summary>
        ''' Same e-mail lookup on a plain context, so permissions are not loaded together with the
        ''' user.
        ''' </summary>
        Public Function ObterDadosPorEmail(ByVal email As String) As UsuarioManutencao
            Return New VOL.EvimailDataContext().UsuarioManutencaos.FirstOrDefault(Function(u) u.EmailUsuario = email)
        End Function

        Public Function InserirUsuario(ByVal usuario As UsuarioManutencao) As String
            Using db As New VOL.EvimailDataContext()
                ' Excluding key 0 treats any stored user with this e-mail as a clash, unless that
                ' user's own key is 0.
                If EmailEmUso(db, usuario.EmailUsuario, 0) Then Return MsgEmailEmUso
                db.UsuarioManutencaos.InsertOnSubmit(usuario)
                db.SubmitChanges()
            End Using
            Return ""
        End Function

        ' Stores the fields of a detached user on the stored user with the same key; with no password
        ' (Nothing) the stored one stays.
        Public Function AlterarUsuario(ByVal usuario As UsuarioManutencao) As String
            Using db As New VOL.EvimailDataContext()
                Dim guardado = db.UsuarioManutencaos.FirstOrDefault(Function(u) u.CodUsuarioManutencao = usuario.CodUsuarioManutencao)
                If guardado Is Nothing Then Return "Usuário não encontrado!"
                ' Passing the user's own key lets a user keep its e-mail. For example, user 7
                ' saving the e-mail it already holds matches only row 7, which is excluded, so
                ' this is False. The lookup runs first, so an unknown user reports "not found"
                ' rather than a clash.
                If EmailEmUso(db, usuario.EmailUsuario, usuario.CodUsuarioManutencao) Then Return MsgEmailEmUso
                guardado.NomeUsuario = usuario.NomeUsuario
                guardado.EmailUsuario = usuario.EmailUsuario
                ' An empty string is not Nothing, so it replaces the stored password.
                If usuario.Senha IsNot Nothing Then guardado.Senha = usuario.Senha
                guardado.IndAtivo = usuario.IndAtivo
                db.SubmitChanges()
            End Using
            Return ""
        End Function

        ''' <summary>
        ''' False when no user has this e-mail. The password is stored exactly as passed.
        ''' </summary>
        Public Function AlterarSenha(ByVal email As String, ByVal senha As String) As Boolean
            Using db As New VOL.EvimailDataContext()
                Dim guardado = db.UsuarioManutencaos.FirstOrDefault(Function(u) u.EmailUsuario = email)
                If guardado Is Nothing Then Return False
                guardado.Senha = senha
                db.SubmitChanges()
            End Using
            Return True
        End Function

        ' Grants a feature; one already granted is left as it is.
        Public Sub IncluirRecurso(ByVal permissao As Permissao)
            Using db As New VOL.EvimailDataContext()
                ' A fresh Permissao carrying only the two keys is inserted, so the caller's
                ' instance is never attached to this context.
                If Not db.Permissaos.Any(Function(p) p.CodUsuarioManutencao = permissao.CodUsuarioManutencao AndAlso p.CodManutencao = permissao.CodManutencao) Then
                    db.Permissaos.InsertOnSubmit(New Permissao With {.CodUsuarioManutencao = permissao.CodUsuarioManutencao, .CodManutencao = permissao.CodManutencao})
                    db.SubmitChanges()
                End If
            End Using
        End Sub

        Public Sub ExcluirRecurso(ByVal permissao As Permissao)
            Using db As New VOL.EvimailDataContext()
                ' Every row with this user/feature pair is removed. When none exists,
                ' SubmitChanges has nothing to write.
                db.Permissaos.DeleteAllOnSubmit(db.Permissaos.Where(Function(p) p.CodUsuarioManutencao = permissao.CodUsuarioManutencao AndAlso p.CodManutencao = permissao.CodManutencao))
                db.SubmitChanges()
            End Using
        End Sub

        Private Const MsgEmailEmUso As String = "Já existe um usuário com este e-mail!"

        ''' <summary>
        ''' cod is the key to ignore. The comparison runs in the database, so case sensitivity
        ''' follows its collation.
        ''' </summary>
        Private Shared Function EmailEmUso(ByVal db As VOL.EvimailDataContext, ByVal email As String, ByVal cod As Integer) As Boolean
            Return db.UsuarioManutencaos.Any(Function(u) u.EmailUsuario = email AndAlso u.CodUsuarioManutencao <> cod)
        End Function
    End Class
End Namespace
