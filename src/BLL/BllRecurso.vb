Namespace Global.BLL
    ''' <summary>The features (Manutencao rows) a maintenance user can be granted.</summary>
    Public Class BllRecurso

        ' The features the user does not hold yet, ordered by name.
        Public Function ListarRecursosDisponiveis(ByVal codUsuario As Integer) As List(Of VOL.EvimailContext.Manutencao)
            Dim db As New VOL.EvimailDataContext()
            Return (From m In db.Manutencaos
                    Where Not db.Permissaos.Any(Function(p) p.CodUsuarioManutencao = codUsuario AndAlso p.CodManutencao = m.CodManutencao)
                    Order By m.NomeManutencao
                    Select m).ToList()
        End Function
    End Class
End Namespace
