' Stands in for the Marlin library's login check (Marlin.Login.Usuario): reads the stored password of a
' login from the table and fields it is given, on the database of StringConexao, and compares it with
' the DESCrypt text of the password typed.
Imports System.Data.Common
Imports Marlin.Criptografia.Marlin

Namespace Marlin.Login
    Public Class Usuario
        Public CampoLogin As String
        Public CampoSenha As String
        Public Tabela As String
        Public StringConexao As String
        Public ReturnCode As Integer
        Public IsValid As Boolean
        Public Mensagem As String
        Public Senha As String

        Public Sub Login(ByVal login As String, ByVal senha As String)
            IsValid = False
            Dim guardada As String = Nothing
            If LerSenha(login, guardada) AndAlso guardada IsNot Nothing Then
                IsValid = (guardada = New DESCrypt().Encrypt(senha, Nothing, Nothing))
            End If
        End Sub

        Public Sub GetSenha(ByVal login As String)
            Senha = ""
            Dim guardada As String = Nothing
            If LerSenha(login, guardada) AndAlso guardada IsNot Nothing Then
                Senha = New DESCrypt().Decrypt(guardada, Nothing, Nothing)
            End If
        End Sub

        ' Runs the query; ReturnCode 0 when it ran, else 1 with the error in Mensagem.
        Private Function LerSenha(ByVal login As String, ByRef guardada As String) As Boolean
            ReturnCode = 0
            Mensagem = ""
            Try
                Using cn As DbConnection = SqlServerStandIn.SqlStandInFactory.Instance.CreateConnection()
                    cn.ConnectionString = StringConexao
                    cn.Open()
                    Using cmd As DbCommand = cn.CreateCommand()
                        cmd.CommandText = "SELECT [" & CampoSenha & "] FROM [" & Tabela & "] WHERE [" & CampoLogin & "] = @login"
                        Dim p As DbParameter = cmd.CreateParameter()
                        p.ParameterName = "@login"
                        p.Value = login
                        cmd.Parameters.Add(p)
                        Dim r As Object = cmd.ExecuteScalar()
                        If r IsNot Nothing AndAlso Not IsDBNull(r) Then guardada = CStr(r)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                ReturnCode = 1
                Mensagem = ex.Message
                Return False
            End Try
        End Function
    End Class
End Namespace
