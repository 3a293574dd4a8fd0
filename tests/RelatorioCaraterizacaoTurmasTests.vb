''' <summary>
''' Tests a report builder in two stages. First, AdicionarItemCaraterizacao.CriaPaineis turns groups
''' of categories into a body report: a table in the "detail" section with one row panel per group
''' and one panel per category. Then a LayoutReport adds the header, the footer or the whole
''' rendered PDF. Each test builds a fresh body through Corpo before calling LayoutCabecalho,
''' LayoutRodape or LayoutRepor, passing the LayoutReport as both receiver and argument. The PDF
''' tests pass the bytes to the poppler command-line tools, which must be runnable from the test
''' process.
''' </summary>
Public Class RelatorioCaraterizacaoTurmasTests

    ''' <summary>
    ''' Total is the number of designations, and options are valued by position from 1: "F", "M"
    ''' gives F=1 and M=2, which the expected "11", "1", "12", "2" pairs later rely on.
    ''' </summary>
    Private Shared Function Categoria(titulo As String, exibirTotal As Boolean, media As Double, ParamArray designacoes As String()) As CategoriaCaraterizacao
        Dim nova As New CategoriaCaraterizacao With {.Titulo = titulo, .ExibirTotal = exibirTotal, .Media = media, .Total = designacoes.Length}
        For i = 0 To designacoes.Length - 1
            nova.Opcoes.Add(New CategoriaCaraterizacao.OpcaoCaraterizacao With {.Designacao = designacoes(i), .Valor = i + 1})
        Next
        Return nova
    End Function

    ''' <summary>
    ''' Ordem, not argument order, decides the row a group lands in.
    ''' </summary>
    Private Shared Function Grupo(ordem As Integer, titulo As String, ParamArray categorias As CategoriaCaraterizacao()) As CaraterizacaoTurmas_DataSource
        Return New CaraterizacaoTurmas_DataSource With {.Ordem = ordem, .Titulo = titulo, .Itens = categorias.ToList()}
    End Function

    ''' <summary>
    ''' Each call builds a new report, so tests share no layout state; paisagem selects the
    ''' landscape column positions inside CriaPaineis.
    ''' </summary>
    Private Shared Function Corpo(paisagem As Boolean, ParamArray grupos As CaraterizacaoTurmas_DataSource()) As RelatorioCaraterizacaoTurmas
        Return New RelatorioCaraterizacaoTurmas.AdicionarItemCaraterizacao().CriaPaineis(grupos.ToList(), paisagem)
    End Function

    ''' <summary>
    ''' Fixed header and footer data with a single contact, and orientacaoFolha set to match the
    ''' body's orientation.
    ''' </summary>
    Private Shared Function Layout(paisagem As Boolean) As RelatorioCaraterizacaoTurmas.LayoutReport
        Dim novo As New RelatorioCaraterizacaoTurmas.LayoutReport With {
            .Escola = "Escola Básica de Teste", .Agrupamento = "Agrupamento de Teste", .Ano = "8.º", .Turma = "B",
            .AnoLetivo = "2026/2027", .Morada = "Rua do Teste, 2", .NomeRelatorio = "Relatório T", .orientacaoFolha = paisagem}
        novo.Contatos.Add(New RelatorioCaraterizacaoTurmas.LayoutReport.TodosContatos With {.telefone = "211", .email = "t@escola.example", .fax = "212"})
        Return novo
    End Function

    ''' <summary>The table that CriaPaineis fills, found as its own 6 pt pass finds it.</summary>
    Private Shared Function Tabela(relatorio As RelatorioCaraterizacaoTurmas) As Table
        Return DirectCast(relatorio.Items.First(Function(x) x.Name = "detail").Items.First(), Table)
    End Function

    ''' <summary>
    ''' Row panels come first, then the panels nested in each row, flattened in row order.
    ''' </summary>
    Private Shared Function PaineisCategoria(relatorio As RelatorioCaraterizacaoTurmas) As List(Of Panel)
        Return Tabela(relatorio).Items.OfType(Of Panel)().SelectMany(Function(linha) linha.Items.OfType(Of Panel)()).ToList()
    End Function

    ''' <summary>
    ''' Only direct TextBox children are read, in item order, so nested panels contribute nothing.
    ''' </summary>
    Private Shared Function Textos(item As ReportItemBase) As List(Of String)
        Return item.Items.OfType(Of TextBox)().Select(Function(t) t.Value).ToList()
    End Function

    ''' <summary>What a poppler tool (pdftotext or pdfinfo) prints of the PDF.</summary>
    Private Shared Function Poppler(programa As String, pdf As Byte()) As String
        ' The PDF is written to a temporary file because the tool reads a path.
        Dim caminho = System.IO.Path.GetTempFileName()
        System.IO.File.WriteAllBytes(caminho, pdf)
        ' For pdftotext the extra " -" sends the text to standard output; pdfinfo prints there
        ' without it.
        Dim inicio As New ProcessStartInfo(programa, caminho & If(programa = "pdftotext", " -", "")) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = System.Text.Encoding.UTF8}
        Using processo = Process.Start(inicio)
            ' Output is read to the end before WaitForExit, so a full pipe cannot block the child
            ' while the test waits on it.
            Dim saida = processo.StandardOutput.ReadToEnd()
            processo.WaitForExit()
            ' A nonzero exit code fails the test instead of returning partial output.
            Assert.Equal(0, processo.ExitCode)
            Return saida
        End Using
    End Function

    <Fact>
    Public Sub CriaPaineis_UmaLinhaPorGrupo_PelaOrdem_ComUmPainelPorCategoria()
        ' Group 2 is passed before group 1, so the expected order proves sorting by Ordem.
        Dim relatorio = Corpo(False,
            Grupo(2, "Família", Categoria("Irmãos", False, 0, "Um")),
            Grupo(1, "Alunos", Categoria("Género", False, 0, "F", "M"), Categoria("Idade", False, 0, "11", "12", "13")))

        ' Two groups give two body rows, while an empty body still keeps one row (see the last
        ' CriaPaineis test).
        Assert.Equal(2, Tabela(relatorio).Body.Rows.Count)
        Dim linhas = Tabela(relatorio).Items.OfType(Of Panel)().ToList()
        ' The first item of each row panel is the box holding the group title.
        Assert.Equal({"Alunos", "Família"}, linhas.Select(Function(linha) DirectCast(linha.Items(0), TextBox).Value))
        Assert.Equal({"Género", "Idade"}, linhas(0).Items.OfType(Of Panel)().Select(Function(p) p.Name))
        ' Each option appears as designation then value, and the category title comes last.
        Assert.Equal({"11", "1", "12", "2", "13", "3", "Idade"}, Textos(linhas(0).Items.OfType(Of Panel)().Last()))
    End Sub

    <Theory>
    <InlineData(False, 210)>
    <InlineData(True, 297)>
    Public Sub LayoutCabecalho_PoeOsDadosDaTurma_EAOrientacao(paisagem As Boolean, larguraFolha As Double)
        Dim relatorio = Corpo(paisagem)
        Dim dados = Layout(paisagem)
        ' LayoutCabecalho gets the body built by Corpo plus the same LayoutReport it is called on.
        dados.LayoutCabecalho(relatorio, dados)

        Assert.Equal(paisagem, relatorio.PageSettings.Landscape)
        Dim cabecalho = relatorio.Items.OfType(Of PageHeaderSection)().Single()
        ' "Caracterização da Turma" is fixed header text; the rest comes from Layout.
        For Each esperado In {"Escola Básica de Teste", "Agrupamento de Teste", "8.º", "B", "2026/2027", "Caracterização da Turma"}
            Assert.Contains(esperado, Textos(cabecalho))
        Next
        ' The school's name box ends on the sheet, right of the 10 mm left margin.
        Dim escola = cabecalho.Items.OfType(Of TextBox)().Single(Function(t) t.Value = dados.Escola)
        Assert.InRange(10 + escola.Location.X.Value + escola.Width.Value, 0, larguraFolha)
    End Sub

    <Fact>
    Public Sub LayoutRodape_PoeMoradaNomeEPrimeiroContato()
        Dim relatorio = Corpo(False)
        Dim dados = Layout(False)
        ' A second contact is appended to show that only the first one reaches the footer.
        dados.Contatos.Add(New RelatorioCaraterizacaoTurmas.LayoutReport.TodosContatos With {.telefone = "999"})
        dados.LayoutRodape(relatorio, dados)

        Dim rodape = Textos(relatorio.Items.OfType(Of PageFooterSection)().Single())
        ' Labels are glued to their values with no space, as in "Tel:211".
        For Each esperado In {"Rua do Teste, 2", "Relatório T", "Tel:211", "Fax:212", "Email:t@escola.example"}
            Assert.Contains(esperado, rodape)
        Next
        Assert.DoesNotContain("Tel:999", rodape)
        ' DoesNotContain on a list compares whole values, so no footer box may read exactly "1".
        Assert.DoesNotContain("1", rodape)
    End Sub

    <Fact>
    Public Sub LayoutRodape_SemContato_Lanca()
        Dim dados = Layout(False)
        dados.Contatos.Clear()
        ' With no contacts, reading the first one fails with the index error rather than leaving
        ' the fields blank.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() dados.LayoutRodape(Corpo(False), dados))
    End Sub

    <Fact>
    Public Sub LayoutRepor_DaUmPdfComCabecalhoCorpoERodape()
        ' ExibirTotal is True, which is why "Total" is expected in the extracted text.
        Dim relatorio = Corpo(False, Grupo(1, "Alunos", Categoria("Género", True, 0, "Feminino", "Masculino")))
        Dim dados = Layout(False)
        Dim texto = Poppler("pdftotext", dados.LayoutRepor(relatorio, dados))

        ' One small group fits on a page, hence "Página 1 de 1".
        For Each esperado In {"Agrupamento de Teste", "Caracterização da Turma", "Escola Básica de Teste", "Alunos", "Género", "Feminino", "Masculino", "Total", "Rua do Teste, 2", "Página 1 de 1"}
            Assert.Contains(esperado, texto)
        Next
    End Sub

    <Theory>
    <InlineData(False, 151, 162, 171, 182, 190)>
    <InlineData(True, 230, 241, 250, 261, 270)>
    Public Sub TotalEMedia_SoQuandoPedidos_NasColunasDaOrientacao(paisagem As Boolean, mediaLegenda As Integer, media As Integer, totalLegenda As Integer, total As Integer, largura As Integer)
        ' The first category requests only the total (ExibirTotal True, Media 0); the second gives
        ' only a mean (ExibirTotal False, Media 2.5). Each panel must show just its own pair of
        ' columns.
        Dim paineis = PaineisCategoria(Corpo(paisagem, Grupo(1, "G", Categoria("Só total", True, 0, "a"), Categoria("Só média", False, 2.5, "a"))))
        ' Only the legend and value boxes are kept, keyed by name with their X position.
        Dim colunas = Function(painel As Panel) painel.Items.Where(Function(i) i.Name IsNot Nothing AndAlso (i.Name.StartsWith("valor") OrElse i.Name.EndsWith("Legenda"))).
            ToDictionary(Function(i) i.Name, Function(i) i.Location.X.Value)

        ' In landscape every column moves right by 79 (171 to 250 for the total legend), while the
        ' panel widens by 80, from 190 to 270.
        Assert.Equal(New Dictionary(Of String, Double) From {{"totalLegenda", totalLegenda}, {"valorTotal", total}}, colunas(paineis(0)))
        Assert.Equal(New Dictionary(Of String, Double) From {{"mediaLegenda", mediaLegenda}, {"valorMedia", media}}, colunas(paineis(1)))
        Assert.All(paineis, Sub(p) Assert.Equal(largura, p.Width.Value))
    End Sub

    <Theory>
    <InlineData(False, 3, 14, 94, 2)>
    <InlineData(False, 5, 34, 40, 17)>
    <InlineData(True, 6, 14, 175, 2)>
    <InlineData(True, 8, 36, 40, 17)>
    Public Sub Opcoes_QuebramALinhaAoEncher_EAAlturaCresce(paisagem As Boolean, opcoes As Integer, altura As Double, xUltima As Double, yUltima As Double)
        ' Designations are "o1" to "on", so the last option is found by name.
        Dim designacoes = Enumerable.Range(1, opcoes).Select(Function(i) "o" & i).ToArray()
        Dim painel = PaineisCategoria(Corpo(paisagem, Grupo(1, "G", Categoria("C", False, 0, designacoes)))).Single()

        ' Heights are compared to 6 decimal places.
        Assert.Equal(altura, painel.Height.Value, 6)
        Dim ultima = painel.Items.OfType(Of TextBox)().Single(Function(t) t.Value = "o" & opcoes)
        ' In portrait, 3 options stay on one line of height 14 with the last at x 94, y 2. Five
        ' options wrap, putting the last at x 40, y 17 and raising the height to 34. Landscape
        ' keeps 6 on one line (last at x 175), and 8 wrap to a height of 36.
        Assert.Equal({xUltima, yUltima}, {ultima.Location.X.Value, ultima.Location.Y.Value})
    End Sub

    <Fact>
    Public Sub RotuloDe9a13Letras_ReduzOPainelA6pt_MenosTotalMediaECabecalho()
        ' "Cabo-verdiana" has 13 characters and shrinks its panel to 6 pt; "Indeterminadas" has
        ' 14, which lies outside the 9 to 13 range, so its panel stays at 8 pt.
        Dim paineis = PaineisCategoria(Corpo(False, Grupo(1, "G",
            Categoria("Origem", True, 1.5, "Cabo-verdiana", "Outra"),
            Categoria("Sexo", True, 0, "Feminino", "Indeterminadas"))))
        ' The first text box with the given value is taken, so item order decides which "1" or "2"
        ' is measured.
        Dim tamanho = Function(painel As Panel, valor As String) painel.Items.OfType(Of TextBox)().First(Function(t) t.Value = valor).Style.Font.Size.Value

        For Each valor In {"Cabo-verdiana", "1", "Outra", "2"}
            Assert.Equal(6, tamanho(paineis(0), valor))
        Next
        ' The total, mean and header boxes keep their own size even when the options shrink.
        For Each nome In {"totalLegenda", "valorTotal", "mediaLegenda", "valorMedia", "cabecalhoLinha"}
            Assert.NotEqual(6, paineis(0).Items.OfType(Of TextBox)().Single(Function(t) t.Name = nome).Style.Font.Size.Value)
        Next
        For Each valor In {"Feminino", "Indeterminadas", "1"}
            Assert.Equal(8, tamanho(paineis(1), valor))
        Next
    End Sub

    <Fact>
    Public Sub CriaPaineis_SemGrupos_DeixaSoALinhaDoConstrutor()
        ' With no groups, CriaPaineis adds neither rows nor panels.
        Dim vazia = Tabela(Corpo(False))
        Assert.Equal(1, vazia.Body.Rows.Count)
        Assert.Empty(vazia.Items.OfType(Of Panel)())
    End Sub

    <Theory>
    <InlineData(False, 80, 170, "595.276 x 841.89")>
    <InlineData(True, 125, 255, "841.89 x 595.276")>
    Public Sub Logotipos_NaPosicaoDaOrientacao_EPaginaNaOrientacao(paisagem As Boolean, centro As Double, direita As Double, pagina As String)
        Dim logotipo As Byte()
        ' A 40 by 30 PNG is generated in memory, so the test needs no image file.
        Using imagem As New System.Drawing.Bitmap(40, 30), bytes As New System.IO.MemoryStream()
            imagem.Save(bytes, System.Drawing.Imaging.ImageFormat.Png)
            logotipo = bytes.ToArray()
        End Using
        Dim dados = Layout(paisagem)
        dados.ImagemCentro = logotipo
        dados.ImagemDireita = logotipo
        dados.ImagemEsquerda = logotipo
        Dim relatorio = Corpo(paisagem)

        Dim informacao = Poppler("pdfinfo", dados.LayoutRepor(relatorio, dados))

        Dim logotipos = relatorio.Items.OfType(Of PageHeaderSection)().Single().Items.OfType(Of PictureBox)().ToList()
        ' Picture boxes are added centre, right, left; the left one stays at 0. Landscape moves
        ' the centre by 45 and the right by 85.
        Assert.Equal({centro, direita, 0}, logotipos.Select(Function(p) p.Location.X.Value))
        Assert.All(logotipos, Sub(p) Assert.IsAssignableFrom(Of System.Drawing.Image)(p.Value))
        ' pdfinfo reports the size in points: A4 is 595.276 by 841.89, and the two values swap in
        ' landscape.
        Assert.Contains("Page size:       " & pagina, informacao)
    End Sub

    <Fact>
    Public Sub MuitosGrupos_DaoVariasPaginas_CadaUmaComCabecalhoERodape()
        ' Five groups with two five-option categories each are enough to overflow a single page.
        Dim grupos = Enumerable.Range(1, 5).Select(Function(i) Grupo(i, "Grupo " & i,
            Categoria("A", True, 0, "1", "2", "3", "4", "5"), Categoria("B", True, 0, "1", "2", "3", "4", "5"))).ToArray()
        Dim dados = Layout(False)
        ' pdftotext separates pages with a form feed, and the blank piece after the last one is
        ' dropped.
        Dim paginas = Poppler("pdftotext", dados.LayoutRepor(Corpo(False, grupos), dados)).Split(ChrW(12)).Where(Function(p) p.Trim() <> "").ToList()

        Assert.True(paginas.Count > 1)
        For i = 1 To paginas.Count
            Assert.Contains("Caracterização da Turma", paginas(i - 1))
            ' Every page must carry the header title and its own "Página i de n" footer.
            Assert.Contains("Página " & i & " de " & paginas.Count, paginas(i - 1))
        Next
        ' The last group must reach the final page, so no content is lost in the page break.
        Assert.Contains("Grupo 5", paginas.Last())
    End Sub

End Class
