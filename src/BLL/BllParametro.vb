Imports VOL.EvimailContext

Namespace Global.BLL
    ''' <summary>The site's parameters (name/value settings).</summary>
    Public Class BllParametro

        ''' <summary>
        ''' Returns Nothing when no row has this key. The entity stays tied to the context created
        ''' here, so AlterarParametro copies its fields onto the row loaded in its own context.
        ''' </summary>
        Public Function ObterDetalhesParametro(ByVal cod As Integer) As Parametro
            Return New VOL.EvimailDataContext().Parametros.FirstOrDefault(Function(p) p.CodParametro = cod)
        End Function

        ''' <summary>
        ''' A failure in SubmitChanges, such as a key clash, surfaces as an exception. The only text
        ''' returned is "", meaning success.
        ''' </summary>
        Public Function InserirParametro(ByVal parametro As Parametro) As String
            Using db As New VOL.EvimailDataContext()
                db.Parametros.InsertOnSubmit(parametro)
                db.SubmitChanges()
            End Using
            Return ""
        End Function

        ' Stores the fields of a parameter read earlier on the stored parameter with the same key.
        Public Function AlterarParametro(ByVal parametro As Parametro) As String
            Using db As New VOL.EvimailDataContext()
                Dim guardado = db.Parametros.FirstOrDefault(Function(p) p.CodParametro = parametro.CodParametro)
                ' Callers treat any non-empty return as the error text to show.
                If guardado Is Nothing Then Return "Parâmetro não encontrado!"
                guardado.NomeParametro = parametro.NomeParametro
                guardado.ValorParametro = parametro.ValorParametro
                guardado.DataAlteracao = parametro.DataAlteracao
                ' Only name, value and change time are copied; the key is left as stored.
                db.SubmitChanges()
            End Using
            Return ""
        End Function
    End Class
End Namespace
