Imports System.Text.RegularExpressions

''' <summary>On the running site: DynamicFilterRepeater's filters narrowing the list pages of the seed.</summary>
Public Class FilterTests
    Implements IClassFixture(Of Banco)

    ' Data rows of the page's grid (the pager row and the empty-data row span the columns).
    Private Shared Function Linhas(c As SiteClient) As Integer
        Dim grid = Regex.Match(c.Html, "<table[^>]*GridView1.*?</table>", RegexOptions.Singleline).Value
        grid = Regex.Replace(grid, "<tr[^>]*>\s*<td[^>]*colspan.*", "", RegexOptions.Singleline)
        Return Regex.Matches(grid, "<tr[^>]*>\s*<td").Count
    End Function

    ' Changes one filter field as its AutoPostBack does; returns the grid's rows after.
    Private Shared Function Mudar(c As SiteClient, campo As String, valor As String, Optional outro As String = Nothing) As Integer
        Dim nome = Regex.Match(c.Html, "name=""([^""]*\$" & Regex.Escape(campo) & ")""").Groups(1).Value
        Dim campos As New Dictionary(Of String, String)
        ' A multiple list with nothing picked sends no value (SiteClient would send its first option).
        For Each m As Match In Regex.Matches(c.Html, "<select name=""([^""]*)""[^>]*multiple")
            campos(m.Groups(1).Value) = ""
        Next
        campos(nome) = valor
        ' A second selected option: the same field name in other letters' case (form names ignore case).
        If outro IsNot Nothing Then campos(nome.ToUpper()) = outro
        c.Post(campos, eventTarget:=nome)
        Return Linhas(c)
    End Function

    ' Opens a list as admin and changes one filter: the rows left, fewer than before.
    Private Shared Function Filtrar(lista As String, campo As String, valor As String, Optional outro As String = Nothing) As Integer
        Dim c = SiteClient.Admin()
        c.GetPage(lista)
        Dim antes = Linhas(c)
        Dim depois = Mudar(c, campo, valor, outro)
        Assert.True(depois < antes)
        Return depois
    End Function

    <Fact> Public Sub Text_KeepsTheEqualRowsOnly()
        Assert.Equal(1, Filtrar("/Usuarios/List.aspx", "Login$TextBox1", "bruno.lima"))
    End Sub

    <Fact> Public Sub DecimalRange_WithTheUpperBoundEmpty_KeepsFromTheLowerOn()
        ' Orders of 420.00 and 610.00.
        Assert.Equal(2, Filtrar("/Pedidos/List.aspx", "ValorTotal$tbMin", "400"))
    End Sub

    <Fact> Public Sub DateTimeRange_WithTheEndDateEmpty_KeepsFromTheStartOn()
        ' Orders of 12 to 15 February and one dated next year.
        Dim p As New VOL.EvimailContext.Pedido With {.DataPedido = Today.AddYears(1), .QuantidadeItens = 1, .ValorTotal = 10D, .Situacao = "Aberto", .CodUsuario = 1}
        Using db As New VOL.EvimailDataContext()
            db.Pedidos.InsertOnSubmit(p)
            db.SubmitChanges()
        End Using
        Try
            Assert.Equal(5, Filtrar("/Pedidos/List.aspx", "DataPedido$DataIni", "2026-02-12"))
        Finally
            Using db As New VOL.EvimailDataContext()
                db.Pedidos.DeleteAllOnSubmit(db.Pedidos.Where(Function(x) x.CodPedido = p.CodPedido))
                db.SubmitChanges()
            End Using
        End Try
    End Sub

    <Fact> Public Sub ForeignKeyMultiSelect_KeepsTheRowsOfAnyPickedParent()
        ' Users 1 and 3: orders 1, 3 and 4.
        Assert.Equal(3, Filtrar("/Pedidos/List.aspx", "Usuario$ListBox1", "1", "3"))
    End Sub

    <Fact> Public Sub TextContains_MatchesInTheMiddleOfTheText()
        ' "Manutenção preventiva 1..3" of the 25 services.
        Assert.Equal(3, Filtrar("/Servicos/List.aspx", "NomeServico$TextBox1", "preventiva"))
    End Sub

    <Fact> Public Sub ForeignKey_KeepsTheRowsOfTheChosenParent()
        ' Items 4 and 5 of order 2.
        Assert.Equal(2, Filtrar("/PedidoItens/List.aspx", "Pedido$DropDownList1", "2"))
    End Sub

    <Fact> Public Sub ListWithoutFilterableColumns_HidesTheRepeater()
        Dim c = SiteClient.Admin()
        c.GetPage("/Pedidos/List.aspx")
        Assert.Contains("DynamicFilterRepeater1", c.Html)
        c.GetPage("/Parametros/List.aspx")
        Assert.Contains("SmtpPorta", c.Html)
        Assert.DoesNotContain("DynamicFilterRepeater1", c.Html)
    End Sub

    <Fact> Public Sub FilterNotYetChanged_OrCleared_KeepsEveryRow()
        Dim c = SiteClient.Admin()
        c.GetPage("/Pedidos/List.aspx")
        Assert.Equal(6, Linhas(c))   ' the unticked IndPago box filters nothing until it is changed
        Assert.Equal(2, Mudar(c, "ValorTotal$tbMin", "400"))
        Assert.Equal(6, Mudar(c, "ValorTotal$tbMin", ""))   ' rows past the narrower binding show again
    End Sub
End Class
