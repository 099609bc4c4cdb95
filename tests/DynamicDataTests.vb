Imports System.Text.RegularExpressions
Imports VOL.EvimailContext

''' <summary>On the running site: the Dynamic Data page templates (List, Details, Edit,
''' Insert, ListDetails) and the field templates, on tables that have no custom page for them.</summary>
Public Class DynamicDataTests
    Implements IClassFixture(Of Banco)

    ''' <summary>
    ''' The UniqueID prefix of controls inside the content placeholder. Event targets and field
    ''' names given in full start with it.
    ''' </summary>
    Private Const P = "ctl00$ContentPlaceHolder1$"
    ''' <summary>
    ''' Every row a test creates, directly or through the pages, must start with this text, because
    ''' Apagar finds them by that prefix.
    ''' </summary>
    Private Const Nome = "ZZ Teste DD"

    ' Posts back the link with this text, as a click on it would.
    Private Shared Sub Clicar(c As SiteClient, texto As String, Optional campos As Dictionary(Of String, String) = Nothing)
        ' Matches an anchor whose href is a __doPostBack call with HTML-encoded quotes and whose
        ' text is exactly texto. The two groups are the event target and argument. The text is
        ' escaped, so characters it contains are matched literally.
        Dim m = Regex.Match(c.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;([^&]*)&#39;\)"">" & Regex.Escape(texto) & "</a>")
        Assert.True(m.Success, "link " & texto)
        ' campos are merged over the page's own fields by SiteClient.Post.
        c.Post(campos, eventTarget:=m.Groups(1).Value, eventArgument:=m.Groups(2).Value)
    End Sub

    Private Shared Function Linhas(c As SiteClient, chave As String) As Integer
        ' Counts links to Details with that key in the query string. The tests take this count as
        ' the grid's row count.
        Return Regex.Matches(c.Html, "Details\.aspx\?" & chave & "=").Count
    End Function

    ' Manutencao rows of the test's own; Apagar removes them.
    Private Shared Function NovasManutencoes(n As Integer) As List(Of Integer)
        Using db As New VOL.EvimailDataContext()
            ' Names are numbered from 1: n = 2 gives Nome & " 1" and Nome & " 2", so ids(0) is the
            ' " 1" row.
            Dim rows = Enumerable.Range(1, n).Select(Function(i) New VOL.EvimailContext.Manutencao With {.NomeManutencao = Nome & " " & i, .UrlManutencao = "/dd" & i & ".aspx"}).ToList()
            db.Manutencaos.InsertAllOnSubmit(rows)
            db.SubmitChanges()
            ' SubmitChanges has filled each key, and the list keeps insertion order.
            Return rows.Select(Function(r) r.CodManutencao).ToList()
        End Using
    End Function

    Private Shared Sub Apagar()
        Using db As New VOL.EvimailDataContext()
            ' The prefix also catches rows the site pages created from the tests' values, such as
            ' " novo".
            db.Manutencaos.DeleteAllOnSubmit(db.Manutencaos.Where(Function(m) m.NomeManutencao.StartsWith(Nome)))
            ' Orders are found by Situacao, which covers the " editado" text the Edit test saves.
            db.Pedidos.DeleteAllOnSubmit(db.Pedidos.Where(Function(x) x.Situacao.StartsWith(Nome)))
            db.SubmitChanges()
        End Using
    End Sub

    Private Shared Function NovoPedido() As Pedido
        Using db As New VOL.EvimailDataContext()
            ' User 1 is the parent that FieldTemplates_ShowEachType expects in the link and the
            ' dropdown. The quantity 7 and the total 12.5 are checked again after an edit.
            Dim p As New Pedido With {.DataPedido = New DateTime(2026, 1, 5, 8, 0, 0), .QuantidadeItens = 7, .ValorTotal = 12.5D,
                .Situacao = Nome, .IndPago = False, .CodUsuario = 1}
            db.Pedidos.InsertOnSubmit(p)
            db.SubmitChanges()
            Return p
        End Using
    End Function

    Private Shared Function LerPedido(cod As Integer) As Pedido
        Using db As New VOL.EvimailDataContext()
            ' A fresh context, so the values are read from the database after the site has saved
            ' them.
            Return db.Pedidos.Single(Function(x) x.CodPedido = cod)
        End Using
    End Function

    ' ---------- the page templates ----------
    <Fact> Public Sub List_PagesAndSorts()
        Try
            NovasManutencoes(4)
            ' Counted after the insert, so the total includes the four test rows.
            Dim total = New VOL.EvimailDataContext().Manutencaos.Count()
            Dim c = SiteClient.Admin()
            c.GetPage("/Manutencaos/List.aspx")
            ' The first page shows 10 of them, the grid's page size.
            Assert.Equal(10, Linhas(c, "CodManutencao"))
            ' Sorted twice: descending, the test's rows first.
            c.Post(eventTarget:=P & "GridView1", eventArgument:="Sort$NomeManutencao")
            ' Each Post starts from the page the previous one returned, so the view state carries
            ' the first sort into the second.
            c.Post(eventTarget:=P & "GridView1", eventArgument:="Sort$NomeManutencao")
            Dim nomes = Regex.Matches(c.Html, ">(ZZ Teste DD \d)\n?<").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
            ' Descending by name puts " 4" first. This holds only while no other name sorts after
            ' the prefix.
            Assert.Equal({Nome & " 4", Nome & " 3", Nome & " 2", Nome & " 1"}, nomes)
            c.Post(eventTarget:=P & "GridView1", eventArgument:="Page$2")
            ' Page$2 is the second page, which holds the rest: total - 10 rows, which equals the
            ' remaining count only while the table has at most 20 rows. The test rows all sit on
            ' the first page.
            Assert.Equal(total - 10, Linhas(c, "CodManutencao"))
            Assert.DoesNotContain(Nome, c.Html)
        Finally
            Apagar()
        End Try
    End Sub

    <Fact> Public Sub DetailsByKey_AndQueryStringKeyFiltersTheList()
        Try
            Dim ids = NovasManutencoes(2)
            Dim c = SiteClient.Admin()
            ' ids(1) is the " 2" row, so only that name may appear.
            c.GetPage("/Manutencaos/Details.aspx?CodManutencao=" & ids(1))
            Assert.Contains(Nome & " 2", c.Html)
            Assert.DoesNotContain(Nome & " 1", c.Html)
            ' A key in the List page's query string narrows the grid to that row, and the Insert
            ' link carries the same key.
            c.GetPage("/Manutencaos/List.aspx?CodManutencao=" & ids(0))
            Assert.Equal(1, Linhas(c, "CodManutencao"))
            Assert.Contains(Nome & " 1", c.Html)
            Assert.Contains("Insert.aspx?CodManutencao=" & ids(0), c.Html)
        Finally
            Apagar()
        End Try
    End Sub

    <Fact> Public Sub Edit_SavesTextBooleanDateAndForeignKey()
        Try
            Dim ped = NovoPedido()
            Dim c = SiteClient.Admin()
            c.GetPage("/Pedidos/Edit.aspx?CodPedido=" & ped.CodPedido)
            ' Field names given by their ending are resolved against the page's posted fields. The
            ' unticked checkbox is not among them, so it is given with its full name.
            Clicar(c, "Update", New Dictionary(Of String, String) From {
                {"__Situacao$TextBox1", Nome & " editado"}, {"__DataPedido$TextBox1", "03/04/2026 10:30:00"},
                {P & "DetailsView1$__IndPago$CheckBox1", "on"}, {"__Usuario$DropDownList1", "2"}})
            ' Url holds the address after redirects, so a save ends on the List page.
            Assert.EndsWith("/Pedidos/List.aspx", c.Url)
            Dim salvo = LerPedido(ped.CodPedido)
            Assert.Equal(Nome & " editado", salvo.Situacao)
            Assert.Equal(New DateTime(2026, 3, 4, 10, 30, 0), salvo.DataPedido)
            Assert.True(salvo.IndPago)
            Assert.Equal(2, salvo.CodUsuario)
            ' The boxes Pedidos disables post nothing and keep their values.
            Assert.Equal(7, salvo.QuantidadeItens)
            Assert.Equal(12.5D, salvo.ValorTotal)
        Finally
            Apagar()
        End Try
    End Sub

    <Fact> Public Sub Insert_ThenDeleteFromDetails()
        Try
            Dim c = SiteClient.Admin()
            c.GetPage("/Manutencaos/Insert.aspx")
            ' Clicar also posts the page's own fields, so only the two text boxes are set.
            Clicar(c, "Inserir", New Dictionary(Of String, String) From {{"__NomeManutencao$TextBox1", Nome & " novo"}, {"__UrlManutencao$TextBox1", "/novo.aspx"}})
            Assert.EndsWith("/Manutencaos/List.aspx", c.Url)
            Dim m = New VOL.EvimailDataContext().Manutencaos.Single(Function(x) x.NomeManutencao = Nome & " novo")
            Assert.Equal("/novo.aspx", m.UrlManutencao)

            c.GetPage("/Manutencaos/Details.aspx?CodManutencao=" & m.CodManutencao)
            ' The delete link is posted by its control name with an empty argument, as its click
            ' would.
            c.Post(eventTarget:=P & "DetailsView1$DeleteLinkButton")
            Assert.EndsWith("/Manutencaos/List.aspx", c.Url)
            ' A fresh context, so the check reads the database.
            Assert.False(New VOL.EvimailDataContext().Manutencaos.Any(Function(x) x.CodManutencao = m.CodManutencao))
        Finally
            Apagar()
        End Try
    End Sub

    <Fact> Public Sub Insert_EmptyRequiredFieldIsStoppedByItsValidator()
        Try
            Dim c = SiteClient.Admin()
            c.GetPage("/Manutencaos/Insert.aspx")
            ' The URL box is left empty.
            Clicar(c, "Inserir", New Dictionary(Of String, String) From {{"__NomeManutencao$TextBox1", Nome & " sem url"}})
            ' The post stays on the Insert page instead of redirecting to List.
            Assert.Contains("/Manutencaos/Insert.aspx", c.Url)
            ' Decoded because the page HTML-encodes the accented characters.
            Assert.Contains("O campo UrlManutencao é obrigatório.", Net.WebUtility.HtmlDecode(c.Html))
            ' The validator stopped the insert, so no row with the prefix exists.
            Assert.False(New VOL.EvimailDataContext().Manutencaos.Any(Function(x) x.NomeManutencao.StartsWith(Nome)))
        Finally
            Apagar()
        End Try
    End Sub

    ' ---------- ListDetails, its filters and the selected row ----------
    <Fact> Public Sub ListDetails_FilterNarrowsTheGridAndSelectShowsTheRow()
        ' User 1's orders ordered by key, so deAna(1) is the row the grid shows at index 1 below.
        Dim deAna = New VOL.EvimailDataContext().Pedidos.Where(Function(x) x.CodUsuario = 1).OrderBy(Function(x) x.CodPedido).ToList()
        Dim c = SiteClient.Admin()
        c.GetPage("/Pedidos/ListDetails.aspx")
        ' The first filter in the repeater, which the page must render for the check on the next
        ' line.
        Dim filtro = P & "FilterRepeater$ctl01$DynamicFilter$DropDownList1"
        Assert.Contains("name=""" & filtro & """", c.Html)
        ' Posts the filter itself as event target with value 1, as its AutoPostBack would when
        ' user 1 is picked.
        c.Post(New Dictionary(Of String, String) From {{filtro, "1"}}, eventTarget:=filtro)
        ' Singleline with the lazy .*? cuts from the grid's id to its first closing table tag.
        Dim grade = Regex.Match(c.Html, "id=""ctl00_ContentPlaceHolder1_GridView1"".*?</table>", RegexOptions.Singleline).Value
        ' Each data row has one Select$ postback, and at most 10 rows fit on a page.
        Assert.Equal(Math.Min(deAna.Count, 10), Regex.Matches(grade, "Select\$").Count)
        ' Another user's name must not appear among the filtered rows.
        Assert.DoesNotContain("Bruno Lima", grade)

        ' Select$1 selects the second row, since the index is zero-based, and the DetailsView
        ' shows it.
        c.Post(eventTarget:=P & "GridView1", eventArgument:="Select$1")
        Dim detalhe = Regex.Match(c.Html, "id=""ctl00_ContentPlaceHolder1_DetailsView1"".*?</table>", RegexOptions.Singleline).Value
        ' Line feeds are removed so a value wrapped onto its own line still sits between > and <.
        Assert.Contains(">" & deAna(1).Situacao & "<", detalhe.Replace(vbLf, ""))
    End Sub

    ' ---------- field templates ----------
    <Fact> Public Sub FieldTemplates_ShowEachType()
        Try
            Dim ped = NovoPedido()
            Dim c = SiteClient.Admin()
            c.GetPage("/Pedidos/Details.aspx?CodPedido=" & ped.CodPedido)
            Dim html = c.Html
            ' IndPago is False, so the boolean template shows a disabled, unticked box.
            Assert.Matches("type=""checkbox""[^>]*disabled", html)
            Assert.DoesNotMatch("type=""checkbox""[^>]*checked", html)
            ' Expects the page to format the date exactly as DateTime.ToString does in the test's
            ' culture.
            Assert.Contains(ped.DataPedido.ToString(), html)
            ' The foreign key shows as a link to the parent's Details page, with the parent's
            ' display text.
            Assert.Matches("href=""/Usuarios/Details\.aspx\?CodUsuario=1"">Ana Souza</a>", html)
            ' The child table's link carries this order's key.
            Assert.Contains("href=""/PedidoItens/List.aspx?CodPedido=" & ped.CodPedido & """", html)

            c.GetPage("/Pedidos/Edit.aspx?CodPedido=" & ped.CodPedido)
            ' The Edit dropdown preselects the order's user, key 1.
            Assert.Matches("<option selected=""selected"" value=""1"">", c.Html)
            ' The quantity box shows 7 and is disabled.
            Assert.Matches("value=""7""[^>]*disabled", c.Html)

            ' Text_Edit narrows a short column (UF, 2) and limits its length.
            c.GetPage("/EnderecosUsuarios/Edit.aspx?CodEnderecoUsuario=" & New VOL.EvimailDataContext().EnderecosUsuarios.First().CodEnderecoUsuario)
            ' The pattern fixes the attribute order: size and maxlength come before the field's
            ' name.
            Assert.Matches("size=""2"" maxlength=""2""[^>]*__UF", c.Html)

            ' A long text's hint gives MultilineText_Edit, whose box holds exactly the stored text (after the newline browsers drop).
            c.GetPage("/Emails/Edit.aspx?CodEmail=1")
            ' Skips an optional \r and the \n after the opening tag; group 1 is the content up to
            ' the first closing tag.
            Dim caixa = Regex.Match(c.Html, "<textarea[^>]*__Corpo\$TextBox1""[^>]*>\r?\n(.*?)</textarea>", RegexOptions.Singleline)
            Assert.True(caixa.Success, "textarea")
            Assert.Equal(New VOL.EvimailDataContext().Emails.Single(Function(x) x.CodEmail = 1).Corpo, Net.WebUtility.HtmlDecode(caixa.Groups(1).Value))
        Finally
            Apagar()
        End Try
    End Sub
End Class
