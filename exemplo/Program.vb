''' <summary>
''' Example: builds a class's characterization and writes it as PDF to the path given as the first
''' argument. A second argument (any) makes the page landscape.
''' </summary>
Module Program

    ''' <summary>
    ''' Builds a category from opcoes read as pairs, a designation followed by its count, so the
    ''' list needs an even length; Total is the sum of the counts, e.g. Género with 12 and 10 gets
    ''' Total 22.
    ''' </summary>
    Function Categoria(titulo As String, exibirTotal As Boolean, media As Double, ParamArray opcoes As Object()) As CaraterizacaoTurmas.CategoriaCaraterizacao
        Dim categoriaNova As New CaraterizacaoTurmas.CategoriaCaraterizacao With {.Titulo = titulo, .ExibirTotal = exibirTotal, .Media = media}
        For i = 0 To opcoes.Length - 1 Step 2
            categoriaNova.Opcoes.Add(New CaraterizacaoTurmas.CategoriaCaraterizacao.OpcaoCaraterizacao With {.Designacao = opcoes(i), .Valor = opcoes(i + 1)})
            ' Total starts at 0 and grows by each count, so it matches the options added in this
            ' loop; the Object values are converted late-bound on assignment and addition.
            categoriaNova.Total += opcoes(i + 1)
        Next
        Return categoriaNova
    End Function

    Function Main(args As String()) As Integer
        ' With no output path the program prints its usage and exits with code 1 before building
        ' anything.
        If args.Length < 1 Then
            Console.Error.WriteLine("Uso: Exemplo.exe saida.pdf [paisagem]")
            Return 1
        End If
        Dim paisagem = args.Length > 1

        ' The groups are listed with Ordem 2 first, so their order on the page comes from Ordem
        ' and not from their position in this list.
        Dim grupos As New List(Of CaraterizacaoTurmas.CaraterizacaoTurmas_DataSource) From {
            New CaraterizacaoTurmas.CaraterizacaoTurmas_DataSource With {.Ordem = 2, .Titulo = "Agregado familiar", .Itens = New List(Of CaraterizacaoTurmas.CategoriaCaraterizacao) From {
                Categoria("Irmãos", True, 1.4, "Nenhum", 5, "Um", 9, "Dois", 6, "Três ou mais", 2),
                Categoria("Vive com", True, 0, "Pais", 17, "Mãe", 4, "Pai", 1, "Avós", 0, "Outros familiares", 0)}},
            New CaraterizacaoTurmas.CaraterizacaoTurmas_DataSource With {.Ordem = 1, .Titulo = "Alunos", .Itens = New List(Of CaraterizacaoTurmas.CategoriaCaraterizacao) From {
                Categoria("Género", True, 0, "Feminino", 12, "Masculino", 10),
                Categoria("Idade", False, 12.3, "11 anos", 4, "12 anos", 11, "13 anos", 6, "14 anos", 1),
                Categoria("Nacionalidade", True, 0, "Portuguesa", 19, "Brasileira", 2, "Cabo-verdiana", 1)}}}

        Dim relatorio = New CaraterizacaoTurmas.RelatorioCaraterizacaoTurmas.AdicionarItemCaraterizacao().CriaPaineis(grupos, paisagem)

        ' orientacaoFolha is given the same flag that was passed to CriaPaineis.
        Dim layout As New CaraterizacaoTurmas.RelatorioCaraterizacaoTurmas.LayoutReport With {
            .Escola = "Escola Básica de Exemplo", .Agrupamento = "Agrupamento de Escolas de Exemplo", .Ano = "7.º",
            .Turma = "A", .AnoLetivo = "2026/2027", .Morada = "Rua da Escola, 1, 1000-001 Lisboa",
            .NomeRelatorio = "Caracterização", .orientacaoFolha = paisagem}
        layout.Contatos.Add(New CaraterizacaoTurmas.RelatorioCaraterizacaoTurmas.LayoutReport.TodosContatos With {
            .telefone = "210000000", .email = "secretaria@escola.example", .fax = "210000001"})

        ' LayoutRepor receives the layout both as its target and as an argument; the bytes it
        ' returns replace any file already at the output path.
        System.IO.File.WriteAllBytes(args(0), layout.LayoutRepor(relatorio, layout))
        Return 0
    End Function

End Module
