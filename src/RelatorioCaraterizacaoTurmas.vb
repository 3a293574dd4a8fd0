' Builds a printable class characterisation report with Telerik Reporting. The constructor creates
' three sections and a one-column table in the detail section. The nested LayoutReport fills the
' page header and footer and returns the PDF bytes from ToPDF. The nested
' AdicionarItemCaraterizacao turns each data-source group into navy-bordered panels of label/value
' boxes, puts each group in its own table row, and then evens out font sizes within each panel.
' Both nested classes share state only through the report's Friend section and table fields. The
' header must be laid out before the footer, because the footer reads the page orientation that
' the header sets.
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing

Imports InovarMais.Reporting
Imports InovarMais.Core
Imports InovarMais.Core.Extensions


''' <summary>
''' The Friend fields below are what the nested classes reach into directly: the header, footer and
''' table built here stay empty until LayoutCabecalho, LayoutRodape and AdicionaATabela add items to
''' them.
''' </summary>
Public Class RelatorioCaraterizacaoTurmas
    Inherits Telerik.Reporting.Report

    ''' <summary>
    ''' Filled only by LayoutCabecalho and aplicaImagem; the 3 cm height set in the constructor is
    ''' replaced there by 60 mm.
    ''' </summary>
    Friend WithEvents pageHeaderSection1 As Telerik.Reporting.PageHeaderSection
    Friend WithEvents detail As Telerik.Reporting.DetailSection
    ''' <summary>
    ''' Filled only by LayoutRodape, which also replaces the 3 cm height with 15 mm and sets a 2.5
    ''' mm font on the section.
    ''' </summary>
    Friend WithEvents pageFooterSection1 As Telerik.Reporting.PageFooterSection
    ''' <summary>
    ''' Single-column table: AdicionaATabela puts one group panel into column 0 of each body row,
    ''' and CriaPaineis later finds this table again as the first item of the section named
    ''' "detail".
    ''' </summary>
    Friend WithEvents TabelaPaineis As Telerik.Reporting.Table
    ''' <summary>
    ''' Added to the table's Items in the constructor but never made cell content; the final font
    ''' pass in CriaPaineis skips it because it only walks Panel items.
    ''' </summary>
    Friend WithEvents caixaTexto As Telerik.Reporting.TextBox

    ''' <summary>
    ''' Builds the report skeleton in code rather than through InitializeComponent, so the A4 paper
    ''' and margins set here are what every report starts with until LayoutCabecalho overrides the
    ''' margins.
    ''' </summary>
    Public Sub New()
        Dim styleRule1 As Telerik.Reporting.Drawing.StyleRule
        Dim tableGroup1 As New Telerik.Reporting.TableGroup()
        Dim tableGroup2 As New Telerik.Reporting.TableGroup()
        styleRule1 = New Telerik.Reporting.Drawing.StyleRule()
        Me.pageHeaderSection1 = New Telerik.Reporting.PageHeaderSection()
        Me.detail = New Telerik.Reporting.DetailSection()
        Me.pageFooterSection1 = New Telerik.Reporting.PageFooterSection()
        Me.TabelaPaineis = New Telerik.Reporting.Table()
        Me.caixaTexto = New Telerik.Reporting.TextBox()
        ' BeginInit and EndInit bracket all property changes so the report applies them as one
        ' initialisation; any new setup step must go between the two calls.
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'pageHeaderSection1
        '
        Me.pageHeaderSection1.Height = Telerik.Reporting.Drawing.Unit.Cm(3.0R)
        Me.pageHeaderSection1.Name = "pageHeaderSection1"
        '
        'detail
        '
        Me.detail.Height = Telerik.Reporting.Drawing.Unit.Cm(3.299999237060547R)
        ' The table is the only item in the detail section, and the final pass in CriaPaineis
        ' relies on that when it takes the first item of "detail".
        Me.detail.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.TabelaPaineis})
        Me.detail.Name = "detail"
        '
        'pageFooterSection1
        '
        Me.pageFooterSection1.Height = Telerik.Reporting.Drawing.Unit.Cm(3.0R)
        Me.pageFooterSection1.Name = "pageFooterSection1"
        '
        'TabelaPaineis
        '
        Me.TabelaPaineis.Body.Columns.Add(New Telerik.Reporting.TableBodyColumn(Telerik.Reporting.Drawing.Unit.Cm(2.5399999618530273R)))
        ' This starting row is the one AdicionaATabela fills on its first call, when
        ' acrescentaLinha is False; every later group appends a fresh row instead.
        Me.TabelaPaineis.Body.Rows.Add(New Telerik.Reporting.TableBodyRow(Telerik.Reporting.Drawing.Unit.Cm(0.6R)))
        tableGroup1.Name = "tableGroup"
        Me.TabelaPaineis.ColumnGroups.Add(tableGroup1)
        Me.TabelaPaineis.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.caixaTexto})
        Me.TabelaPaineis.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Cm(0.0R), Telerik.Reporting.Drawing.Unit.Cm(0.00010012308484874666R))
        Me.TabelaPaineis.Name = "TabelaPaineis"
        ' A grouping with no expression makes this the detail row group; AdicionaATabela nests one
        ' child group under it for each table row it fills.
        tableGroup2.Groupings.Add(New Telerik.Reporting.Grouping(DirectCast(Nothing, String)))
        tableGroup2.Name = "detailTableGroup"
        ' RowGroups only ever holds this one group, because later code only adds to ChildGroups,
        ' so RowGroups(Count - 1) in AdicionaATabela always resolves to it.
        Me.TabelaPaineis.RowGroups.Add(tableGroup2)
        Me.TabelaPaineis.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Cm(2.5399999618530273R), Telerik.Reporting.Drawing.Unit.Cm(1.2699999809265137R))
        '
        'RelatorioTelerikRunTime
        '
        Me.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.pageHeaderSection1, Me.detail, Me.pageFooterSection1})
        Me.Name = "RelatorioTelerikRunTime"
        ' MarginsU takes left, right, top and bottom in that order, so the report starts with 10
        ' mm on three sides and 0 mm at the bottom.
        Me.PageSettings.Margins = New Telerik.Reporting.Drawing.MarginsU(Telerik.Reporting.Drawing.Unit.Mm(10), Telerik.Reporting.Drawing.Unit.Mm(10), Telerik.Reporting.Drawing.Unit.Mm(10), Telerik.Reporting.Drawing.Unit.Mm(0))
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.A4
        Me.Style.BackgroundColor = System.Drawing.Color.White
        ' The rule matches every text item and HTML text box, so each TextBox created later by the
        ' nested classes gets 2 pt of left and right padding without setting it itself.
        styleRule1.Selectors.AddRange(New Telerik.Reporting.Drawing.ISelector() {New Telerik.Reporting.Drawing.TypeSelector(GetType(Telerik.Reporting.TextItemBase)), New Telerik.Reporting.Drawing.TypeSelector(GetType(Telerik.Reporting.HtmlTextBox))})
        styleRule1.Style.Padding.Left = Telerik.Reporting.Drawing.Unit.Point(2.0R)
        styleRule1.Style.Padding.Right = Telerik.Reporting.Drawing.Unit.Point(2.0R)
        Me.StyleSheet.AddRange(New Telerik.Reporting.Drawing.StyleRule() {styleRule1})
        Me.Width = Telerik.Reporting.Drawing.Unit.Cm(3.0999996662139893R)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    'NOTE: The following procedure is required by the telerik Reporting Designer
    'It can be modified using the telerik Reporting Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'CriarRelatorioRunTime
        '
        Me.Name = "CriarRelatorioRunTime"
        Me.PageSettings.Margins = New Telerik.Reporting.Drawing.MarginsU(Telerik.Reporting.Drawing.Unit.Mm(25.399999618530273R), Telerik.Reporting.Drawing.Unit.Mm(25.399999618530273R), Telerik.Reporting.Drawing.Unit.Mm(25.399999618530273R), Telerik.Reporting.Drawing.Unit.Mm(25.399999618530273R))
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.A4
        Me.Width = Telerik.Reporting.Drawing.Unit.Cm(15.0R)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

#Region "Layout"
    ''' <summary>
    ''' Holds the header and footer data and lays them onto a RelatorioCaraterizacaoTurmas passed
    ''' in; its methods read the layoutREPORT argument, not the instance's own properties.
    ''' </summary>
    Public Class LayoutReport

        Public Property Escola As String = Nothing

        Public Property Agrupamento As String = Nothing

        Public Property Ano As String = Nothing

        Public Property AnoLetivo As String = Nothing

        Public Property Turma As String = Nothing

        Public Property Morada As String = Nothing

        ''' <summary>
        ''' LayoutRodape reads only the first element, so the list must hold at least one entry
        ''' before the footer is built.
        ''' </summary>
        Public Property Contatos As New List(Of TodosContatos)

        ''' <summary>
        ''' The three image byte arrays are each turned into a picture 20 by 15 mm near the top of
        ''' the header; only their x position differs.
        ''' </summary>
        Public Property ImagemCentro As Byte()

        Public Property ImagemEsquerda As Byte()

        Public Property ImagemDireita As Byte()

        Public Property DadosTitulo As New List(Of titulo)

        Public Property NomeRelatorio As String = Nothing

        ''' <summary>
        ''' True means landscape; LayoutCabecalho copies it into PageSettings.Landscape, and both
        ''' layout methods branch on that setting.
        ''' </summary>
        Public Property orientacaoFolha As Boolean

        Public Class TodosContatos
            Public Property telefone As String

            Public Property email As String

            Public Property fax As String
        End Class

        Public Class titulo
            Public Property titulo As String

            Public Property localizacao As Char
        End Class

        ''' <summary>
        ''' The order of the two calls matters: LayoutCabecalho sets PageSettings.Landscape, and
        ''' LayoutRodape then picks its coordinates from that setting. The same report object is
        ''' changed in place, and its final state is exported through ToPDF.
        ''' </summary>
        Public Function LayoutRepor(ByVal relatorio As RelatorioCaraterizacaoTurmas, ByVal layoutREPORT As LayoutReport) As Byte()
            LayoutCabecalho(relatorio, layoutREPORT)

            Return LayoutRodape(relatorio, layoutREPORT).ToPDF()
        End Function

        ''' <summary>
        ''' Every coordinate and size passed to aplicaCaixaTexto here is in whole millimetres
        ''' measured from the header's top-left corner. Calling this twice on the same report adds a
        ''' second copy of every header item.
        ''' </summary>
        Public Sub LayoutCabecalho(ByVal relatorio As RelatorioCaraterizacaoTurmas, ByVal layoutREPORT As LayoutReport)

            Dim linhaPreta As New Telerik.Reporting.TextBox(), linhaCinzenta As New Telerik.Reporting.TextBox(), agr As New Telerik.Reporting.TextBox(), anoTitulo As New Telerik.Reporting.TextBox(), valorAno As New Telerik.Reporting.TextBox()
            Dim textboxTurma As New Telerik.Reporting.TextBox(), valorTurma As New Telerik.Reporting.TextBox(), anoLetivo As New Telerik.Reporting.TextBox(), valorAnoLetivo As New Telerik.Reporting.TextBox()
            Dim tituloRelatorio As New Telerik.Reporting.TextBox(), textboxEscola As New Telerik.Reporting.TextBox()
            ' marque holds one flag per side in the order top, right, bottom, left for
            ' aplicaCaixaTexto; a non-empty entry turns that side's border on.
            Dim valorEscola As New Telerik.Reporting.TextBox(), imgCentro As System.Drawing.Image = Nothing, marque As String() = New String(3) {}

            ' Set first because the branch below and the whole of LayoutRodape choose their
            ' coordinates from this setting.
            relatorio.PageSettings.Landscape = layoutREPORT.orientacaoFolha

            'Definir o estilo do TextBox

            relatorio.PageSettings.Margins.Bottom = Telerik.Reporting.Drawing.Unit.Mm(0)
            ' With 10 mm side margins, A4 leaves 297 - 20 = 277 mm of width in landscape and 210 -
            ' 20 = 190 mm in portrait, which is why the widths below are about 275 mm or 190 mm.
            relatorio.PageSettings.Margins.Left = Telerik.Reporting.Drawing.Unit.Mm(10)
            relatorio.PageSettings.Margins.Right = Telerik.Reporting.Drawing.Unit.Mm(10)
            relatorio.PageSettings.Margins.Top = Telerik.Reporting.Drawing.Unit.Mm(0)


            ' Both branches place the same twelve text boxes at the same y offsets; only the
            ' widths and the image x positions change with the orientation.
            If relatorio.PageSettings.Landscape Then 'Se o modo de pagina for Landscape
                ' Linha dupla

                marque(2) = "1"
                ' The double rule uses two 1 mm boxes at y = 25: the black one has only its bottom
                ' border (at 26 mm) and the grey one only its top border (at 25 mm), so two lines
                ' appear 1 mm apart.
                aplicaCaixaTexto(linhaPreta, 1, 275, 0, 25, BorderType.Solid, Color.Black, marque)

                ' Clears entries 0 to 2; entry 3 is never set in this method, so after the clear
                ' no side is marked for the next box.
                System.Array.Clear(marque, 0, 3)

                marque(0) = "1"
                aplicaCaixaTexto(linhaCinzenta, 1, 275, 0, 25, BorderType.Solid, Color.Gray, marque)

                System.Array.Clear(marque, 0, 3)

                'Item Agrupamento

                agr.Value = layoutREPORT.Agrupamento 'Carrega o campo Agrupamento
                ' In landscape the Agrupamento box is 10 mm tall and 280 mm wide at y = 20; in
                ' portrait it is 1 mm tall and 190 mm wide. Its centring is applied after the
                ' branch.
                aplicaCaixaTexto(agr, 10, 280, 0, 20, BorderType.None, Color.Gray, marque)

                'Item Dados principais do relatório
                'Qdroado Violet
                aplicaCaixaTexto(tituloRelatorio, 8, 275, 0, 28, BorderType.None, Color.White, marque)
                With tituloRelatorio
                    .Style.BackgroundColor = Color.Navy
                    .Style.Color = Color.White
                    .Value = "Caracterização da Turma"
                    .Style.TextAlign = HorizontalAlign.Center
                    .Style.VerticalAlign = VerticalAlign.Middle
                End With

                'Escola
                aplicaCaixaTexto(textboxEscola, 1, 15, 0, 37, BorderType.None, Color.White, marque)
                textboxEscola.Value = "Escola :"

                ' The value sits 1 mm to the right of its 15 mm label (label 0 to 15, value 16 to
                ' 276 mm), on the same row at y = 37.
                aplicaCaixaTexto(valorEscola, 1, 260, 16, 37, BorderType.None, Color.White, marque)
                valorEscola.Value = layoutREPORT.Escola


                'Caixa Texto "Ano:"
                aplicaCaixaTexto(anoTitulo, 1, 10, 0, 43, BorderType.None, Color.White, marque)
                anoTitulo.Value = "Ano :"

                'CAixa texto valor "ano"
                aplicaCaixaTexto(valorAno, 1, 15, 11, 43, BorderType.None, Color.White, marque)
                valorAno.Value = layoutREPORT.Ano

                'Caixa Texto "turma:"
                aplicaCaixaTexto(textboxTurma, 1, 15, 32, 43, BorderType.None, Color.White, marque)
                textboxTurma.Value = "Turma :"

                'Caixa Texto valor "Turma"
                aplicaCaixaTexto(valorTurma, 1, 10, 45, 43, BorderType.None, Color.White, marque)
                valorTurma.Value = layoutREPORT.Turma

                'Caixa Texto "AnoLetivo"
                aplicaCaixaTexto(anoLetivo, 1, 30, 56, 43, BorderType.None, Color.White, marque)
                anoLetivo.Value = "Ano Letivo :"

                'Caixa Texto "Ano"
                aplicaCaixaTexto(valorAnoLetivo, 1, 20, 77, 43, BorderType.None, Color.White, marque)
                valorAnoLetivo.Value = layoutREPORT.AnoLetivo

                'Adicionar a Imagem

                aplicaImagem(layoutREPORT.ImagemCentro, 125, relatorio)
                aplicaImagem(layoutREPORT.ImagemDireita, 255, relatorio)
                aplicaImagem(layoutREPORT.ImagemEsquerda, 0, relatorio)
            Else


                'FOLHA EM PÉ

                ' Linha dupla

                marque(2) = "1"
                ' Same double rule as in landscape, narrowed to the 190 mm portrait width.
                aplicaCaixaTexto(linhaPreta, 1, 190, 0, 25, BorderType.Solid, Color.Black, marque)

                System.Array.Clear(marque, 0, 3)

                marque(0) = "1"
                aplicaCaixaTexto(linhaCinzenta, 1, 190, 0, 25, BorderType.Solid, Color.Gray, marque)

                System.Array.Clear(marque, 0, 3)

                'Item Agrupamento

                agr.Value = layoutREPORT.Agrupamento 'Carrega o campo Agrupamento


                ' Unlike the landscape branch, the Agrupamento box here is 1 mm tall.
                aplicaCaixaTexto(agr, 1, 190, 0, 20, BorderType.None, Color.Gray, marque)

                'Item Dados principais do relatório
                'Qdroado Violet
                aplicaCaixaTexto(tituloRelatorio, 8, 190, 0, 28, BorderType.None, Color.White, marque)
                With tituloRelatorio
                    .Style.BackgroundColor = Color.Navy
                    .Style.Color = Color.White
                    .Value = "Caracterização da Turma"
                    .Style.TextAlign = HorizontalAlign.Center
                    .Style.VerticalAlign = VerticalAlign.Middle
                End With

                'Escola
                aplicaCaixaTexto(textboxEscola, 1, 15, 0, 37, BorderType.None, Color.White, marque)
                textboxEscola.Value = "Escola :"

                ' Label 0 to 15 mm, value 16 to 191 mm, keeping the row inside the portrait width.
                aplicaCaixaTexto(valorEscola, 1, 175, 16, 37, BorderType.None, Color.White, marque)
                valorEscola.Value = layoutREPORT.Escola


                'Caixa Texto "Ano:"
                aplicaCaixaTexto(anoTitulo, 1, 10, 0, 43, BorderType.None, Color.White, marque)
                anoTitulo.Value = "Ano :"

                'CAixa texto valor "ano"
                aplicaCaixaTexto(valorAno, 1, 15, 11, 43, BorderType.None, Color.White, marque)
                valorAno.Value = layoutREPORT.Ano

                'Caixa Texto "turma:"
                aplicaCaixaTexto(textboxTurma, 1, 15, 32, 43, BorderType.None, Color.White, marque)
                textboxTurma.Value = "Turma :"

                'Caixa Texto valor "Turma"
                aplicaCaixaTexto(valorTurma, 1, 10, 45, 43, BorderType.None, Color.White, marque)
                valorTurma.Value = layoutREPORT.Turma

                'Caixa Texto "AnoLetivo"
                aplicaCaixaTexto(anoLetivo, 1, 30, 56, 43, BorderType.None, Color.White, marque)
                anoLetivo.Value = "Ano Letivo :"

                'Caixa Texto "Ano"
                aplicaCaixaTexto(valorAnoLetivo, 1, 20, 77, 43, BorderType.None, Color.White, marque)
                valorAnoLetivo.Value = layoutREPORT.AnoLetivo

                'Adicionar a Imagem

                aplicaImagem(layoutREPORT.ImagemCentro, 80, relatorio)
                aplicaImagem(layoutREPORT.ImagemDireita, 170, relatorio)
                aplicaImagem(layoutREPORT.ImagemEsquerda, 0, relatorio)
            End If
            'fim

            agr.Style.TextAlign = HorizontalAlign.Center

            ' The pictures were already added to this section by aplicaImagem, so the header ends
            ' up with these twelve text boxes plus three pictures.
            Dim painelCabecalho As PageHeaderSection = relatorio.pageHeaderSection1
            With painelCabecalho.Items
                .Add(linhaPreta) 'Linha preta
                .Add(linhaCinzenta) 'Linha cinzenta
                .Add(agr)   'Nome do Agrupamento
                .Add(anoTitulo) 'Ano Titulo
                .Add(valorAno) 'valor Ano
                .Add(textboxTurma) 'Turma Titulo
                .Add(valorTurma) 'Valor Turma
                .Add(anoLetivo) 'AnoLetivo Titulo
                .Add(valorAnoLetivo)
                .Add(tituloRelatorio)
                .Add(textboxEscola)
                .Add(valorEscola)
            End With

            'Definir altura do painel
            painelCabecalho.Height = Telerik.Reporting.Drawing.Unit.Mm(60)

        End Sub

        ''' <summary>
        ''' Reads PageSettings.Landscape to choose coordinates, so it relies on LayoutCabecalho
        ''' having run first. It returns the same report instance it was given, after filling the
        ''' footer.
        ''' </summary>
        Public Function LayoutRodape(relatorio As RelatorioCaraterizacaoTurmas, layoutREPORT As LayoutReport) As RelatorioCaraterizacaoTurmas

            Dim marque As String() = New String(3) {}

            Dim linhaRodape As New TextBox(), morada As New TextBox(), numeroPagina As New TextBox(), data As New TextBox(), telefone As New Telerik.Reporting.TextBox(), email As New Telerik.Reporting.TextBox()
            Dim fax As New Telerik.Reporting.TextBox(), nomeRelatorio As New Telerik.Reporting.TextBox()

            'Rodapé
            'Título
            '----------------------------
            'Morada____|__910005689___|
            '----------------------------

            'rodape por não resolver o problema a nível geral
            'Quando houver multiplos contactos de cada tipo(Email,telefone e Fax) não adiciona os outros contactos

            'define a proporção dos itens a serem adicionados no rodapé
            nomeRelatorio.Value = layoutREPORT.NomeRelatorio
            morada.Value = layoutREPORT.Morada
            ' DateTime.Now is formatted with the current culture when this line runs, so the
            ' printed time is fixed at layout time rather than at each render.
            data.Value = "Impresso em:" & DateTime.Now()
            ' The curly-brace parts are Telerik embedded expressions evaluated per page, giving
            ' text such as "Página 2 de 5".
            numeroPagina.Value = "Página {PageNumber} de {PageCount}"

            Dim contato As RelatorioCaraterizacaoTurmas.LayoutReport.TodosContatos

            ' Item(0) throws ArgumentOutOfRangeException when Contatos is empty; entries after the
            ' first are not read.
            contato = layoutREPORT.Contatos.Item(0)

            ' A contact field left as Nothing concatenates as empty in VB, so the box shows just
            ' the prefix, for example "Tel:".
            telefone.Value = "Tel:" & contato.telefone
            email.Value = "Email:" & contato.email
            fax.Value = "Fax:" & contato.fax

            If relatorio.PageSettings.Landscape = True Then 'Se o modo de pagina for Landscape
                ' Linha de cima do rodapé
                marque(0) = "1"
                ' The top border of this 1 mm box at y = 0 draws the rule across the top of the
                ' footer.
                aplicaCaixaTexto(linhaRodape, 1, 280, 0, 0, BorderType.Solid, Color.Black, marque)

                System.Array.Clear(marque, 0, 3)

                ' Landscape columns: the address is centred from 70 to 190 mm; telephone and fax
                ' are right-aligned from 250 to 275 mm at y = 1 and y = 4; email runs from 215 to
                ' 275 mm at y = 7, so all three share a right edge; the page number runs from 120
                ' to 180 mm.
                aplicaCaixaTexto(morada, 5, 120, 70, 1, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(telefone, 3, 25, 250, 1, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(fax, 3, 25, 250, 4, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(email, 3, 60, 215, 7, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(numeroPagina, 3, 60, 120, 7, BorderType.None, Color.AliceBlue, marque)
            Else
                'Folha em Pe
                marque(0) = "1"
                aplicaCaixaTexto(linhaRodape, 1, 210, 0, 0, BorderType.Solid, Color.Black, marque)

                System.Array.Clear(marque, 0, 3)

                ' Portrait columns: address 30 to 150 mm; telephone and fax 165 to 190 mm; email
                ' 130 to 190 mm; page number 85 to 145 mm. All right edges stay within 190 mm.
                aplicaCaixaTexto(morada, 5, 120, 30, 1, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(telefone, 3, 25, 165, 1, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(fax, 3, 25, 165, 4, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(email, 3, 60, 130, 7, BorderType.None, Color.AliceBlue, marque)
                aplicaCaixaTexto(numeroPagina, 3, 60, 85, 7, BorderType.None, Color.AliceBlue, marque)
            End If

            'Modo de apresentação do texto
            aplicaCaixaTexto(nomeRelatorio, 5, 20, 0, 1, BorderType.None, Color.AliceBlue, marque)
            aplicaCaixaTexto(data, 5, 55, 0, 7, BorderType.None, Color.AliceBlue, marque)
            email.Style.TextAlign = HorizontalAlign.Right
            fax.Style.TextAlign = HorizontalAlign.Right
            telefone.Style.TextAlign = HorizontalAlign.Right
            morada.Style.TextAlign = HorizontalAlign.Center

            Dim pageFooter As PageFooterSection = relatorio.pageFooterSection1
            With pageFooter.Items
                .Add(linhaRodape)
                .Add(email)
                .Add(fax)
                .Add(data)
                .Add(morada)
                .Add(telefone)
                .Add(nomeRelatorio)
                .Add(numeroPagina)
            End With

            ' The lowest items start at y = 7 and are at most 5 mm tall, so they end by 12 mm,
            ' inside the 15 mm footer.
            pageFooter.Height = Telerik.Reporting.Drawing.Unit.Mm(15)
            ' Set on the section's style; no footer text box sets its own size, so they all
            ' inherit this 2.5 mm font.
            pageFooter.Style.Font.Size = Telerik.Reporting.Drawing.Unit.Mm(2.5)

            ' Reassigns the same value LayoutCabecalho set, so after this method the orientation
            ' always equals orientacaoFolha.
            relatorio.PageSettings.Landscape = layoutREPORT.orientacaoFolha

            Return relatorio
        End Function


        ''' <summary>
        ''' x is in millimetres; every picture sits at y = 2 mm, so with its 15 mm height it ends at
        ''' 17 mm, above the Agrupamento box at 20 mm.
        ''' </summary>
        Private Sub aplicaImagem(ByVal img As Byte(), ByVal x As Double, ByVal relatorio As RelatorioCaraterizacaoTurmas)
            Dim imagem As New Telerik.Reporting.PictureBox
            With imagem
                .Value = img.ToImage()
                .Location = New PointU(Unit.Mm(x), Unit.Mm(2))
                .Size = New SizeU(Unit.Mm(20), Unit.Mm(15))
                ' ScaleProportional fits the image inside the 20 by 15 mm box while keeping its
                ' aspect ratio.
                .Sizing = ImageSizeMode.ScaleProportional
                .MimeType = "image/jpeg"
            End With

            relatorio.pageHeaderSection1.Items.Add(imagem)
        End Sub


        'Está a ser utlizado para aplicar a caixa de texto Including aos lados selecionado
        Private Sub aplicaCaixaTexto(ByVal caixa As TextBox, ByVal altura As Int16, ByVal largura As Int16, ByVal x As Int16, ByVal y As Int16, ByVal contorno As BorderType, ByVal corContorno As Color, ByVal ladosAcontornar As String())
            'Dentro
            With caixa
                ' Height, width and position are taken as whole millimetres, since the parameters
                ' are Int16.
                .Height = Unit.Mm(altura)
                .Width = Unit.Mm(largura)
                .Location = New PointU(Unit.Mm(x), Unit.Mm(y))
                'Top
                'Se  o lado não tem nada ele volta para o next
                If ladosAcontornar(0) <> "" Then
                    .Style.BorderStyle.Top = contorno
                    .Style.BorderColor.Top = corContorno
                End If
                'Right
                If ladosAcontornar(1) <> "" Then
                    .Style.BorderStyle.Right = contorno
                    .Style.BorderColor.Right = corContorno
                End If
                'Bottom
                If ladosAcontornar(2) <> "" Then
                    .Style.BorderStyle.Bottom = contorno
                    .Style.BorderColor.Bottom = corContorno
                End If
                'left
                If ladosAcontornar(3) <> "" Then
                    .Style.BorderStyle.Left = contorno
                    .Style.BorderColor.Left = corContorno
                End If
            End With
        End Sub

    End Class
#End Region

#Region "Relatorio"
    ''' <summary>
    ''' Builds the body of the report. CriaPaineis is the entry point: it calls
    ''' PosicionamentoComponentes (which uses CreateTextBox and coordenadaXY) for each category,
    ''' then calls AdicionaATabela once per group.
    ''' </summary>
    Public Class AdicionarItemCaraterizacao

        ''' <summary>
        ''' locationMm and sizeMm are in millimetres. With personalizavel False the result is a
        ''' bordered, centred value box. With True it is a borderless, right-aligned label. content
        ''' must not be Nothing, because Count reads its length.
        ''' </summary>
        Private Function CreateTextBox(ByVal content As String, ByVal locationMm As System.Drawing.Point, ByVal sizeMm As System.Drawing.Point, ByVal personalizavel As Boolean) As Telerik.Reporting.TextBox
            Dim novaCaixa As New Telerik.Reporting.TextBox()
            If personalizavel = False Then

                'Estilos Base
                With novaCaixa
                    .Style.BackgroundColor = Color.White
                    .Style.BorderStyle.Default = BorderType.Solid
                    ' Value boxes get a very thin solid border on every side, which sets them
                    ' apart from the borderless labels.
                    .Style.BorderWidth.Default = Unit.Mm(0.01)

                    .Style.VerticalAlign = VerticalAlign.Middle
                    .Style.TextAlign = HorizontalAlign.Center
                    .Style.Font.Size = Unit.Point(8)
                End With

            Else
                With novaCaixa
                    ' Example: "Masculino" has 9 characters, so it gets 6 pt and a name such as
                    ' "Caixa402" for location (40, 2); texts of 8 or fewer characters, or more
                    ' than 13, stay at 8 pt. The 6 pt size is the marker the final pass in
                    ' CriaPaineis looks for.
                    If content.Count > 8 And content.Count <= 13 Then
                        .Style.Font.Size = Telerik.Reporting.Drawing.Unit.Point(6)
                        .Name = "Caixa" & locationMm.X & locationMm.Y
                    Else
                        .Style.Font.Size = Telerik.Reporting.Drawing.Unit.Point(8)
                    End If

                    .Style.VerticalAlign = VerticalAlign.Middle
                    .Style.TextAlign = HorizontalAlign.Right
                End With
            End If


            'Adicionar Conteudo
            novaCaixa.Value = content

            'Adicionar Coordenadas da Caixa e o Tamanho da Caixa
            novaCaixa.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Mm(locationMm.X), Telerik.Reporting.Drawing.Unit.Mm(locationMm.Y))
            novaCaixa.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Mm(sizeMm.X), Telerik.Reporting.Drawing.Unit.Mm(sizeMm.Y))

            novaCaixa.Style.Color = Color.Black
            ' Multiline lets long designations wrap inside their 20 mm boxes instead of being cut
            ' to one line.
            novaCaixa.Multiline = True


            Return novaCaixa
        End Function
        'Definição de Coordenadas X onde deve aparecer os dados
        Private Function coordenadaXY(ByVal orientacaoH As Boolean, ByVal campos As CategoriaCaraterizacao, ByVal indicePosicao As Int16, ByVal coordenadas As Int16(), ByVal alturaPainel As Unit) As Telerik.Reporting.Drawing.Unit
            ' indicePosicao is the panel's item count after an option's two boxes are added, so it
            ' grows by 2 per option. At a wrap point this resets x to 40, moves y down 15 mm and
            ' returns a taller height. coordenadas is changed in place, so the caller sees the new
            ' position.
            If orientacaoH = False Then
                If campos.Opcoes.Count >= 3 Then
                    ' Portrait wraps after every 4th option (count 8, 16, … up to 88). Example:
                    ' four options move x 40 → 67 → 94 → 121 → 148; at count 8, x returns to 40, y
                    ' goes from 2 to 17, and the height grows from 4 to 24 mm.
                    If indicePosicao = 8 Or indicePosicao = 16 Or indicePosicao = 24 Or indicePosicao = 32 Or indicePosicao = 40 Or indicePosicao = 48 Or indicePosicao = 56 Or indicePosicao = 64 Or indicePosicao = 72 Or indicePosicao = 80 Or indicePosicao = 88 Then
                        coordenadas(0) = 40
                        coordenadas(1) = coordenadas(1) + 15
                        Return alturaPainel + Telerik.Reporting.Drawing.Unit.Mm(20)
                    End If
                End If
            Else
                If campos.Opcoes.Count >= 7 Then
                    ' Landscape wraps after every 7th option (count 14, 28, … up to 98), since
                    ' seven 27 mm options fit between x = 40 and 229 mm; each wrap adds 22 mm of
                    ' height.
                    If indicePosicao = 14 Or indicePosicao = 28 Or indicePosicao = 42 Or indicePosicao = 56 Or indicePosicao = 70 Or indicePosicao = 84 Or indicePosicao = 98 Then
                        coordenadas(0) = 40
                        coordenadas(1) = coordenadas(1) + 15
                        Return alturaPainel + Telerik.Reporting.Drawing.Unit.Mm(22)
                    End If
                End If
            End If


            ' No wrap point reached, so the height is returned unchanged.
            Return alturaPainel
        End Function

        'Aplicar estilo ao Painel
        Private Function PersonalizacaoPainel(ByVal painel As Telerik.Reporting.Panel, ByVal orientacaoH As Boolean) As Telerik.Reporting.Panel
            ' Gives the panel a navy solid border on all four sides; orientacaoH is not read.
            With painel.Style
                .BorderStyle.Bottom = Telerik.Reporting.Drawing.BorderType.Solid
                .BorderStyle.Left = Telerik.Reporting.Drawing.BorderType.Solid
                .BorderStyle.Right = Telerik.Reporting.Drawing.BorderType.Solid
                .BorderStyle.Top = Telerik.Reporting.Drawing.BorderType.Solid
                .BorderColor.Default = Color.Navy
            End With

            Return painel
        End Function

        Private Function PosicionamentoComponentes(ByVal coordenadas As Int16(), ByVal categoria As CategoriaCaraterizacao, ByVal painel As Telerik.Reporting.Panel, ByVal orientacaoH As Boolean) As Telerik.Reporting.Panel

            Dim caixaDesignacao As Telerik.Reporting.TextBox, caixaValor As Telerik.Reporting.TextBox

            ' Each option takes 27 mm: a 20 mm label at x, then a 6 mm value at x + 21, leaving
            ' the next option at x + 27.
            For Each opcao As CategoriaCaraterizacao.OpcaoCaraterizacao In categoria.Opcoes
                'Criar o Conteudo para o Painel

                caixaDesignacao = CreateTextBox(opcao.Designacao, New System.Drawing.Point(coordenadas(0), coordenadas(1)), New System.Drawing.Point(20, 10), True)

                coordenadas(0) = coordenadas(0) + 21
                caixaValor = CreateTextBox(opcao.Valor, New System.Drawing.Point(coordenadas(0), coordenadas(1)), New System.Drawing.Point(6, 10), False)
                coordenadas(0) = coordenadas(0) + 6

                painel.Items.Add(caixaDesignacao)
                painel.Items.Add(caixaValor)

                ' Checked after both boxes are added, so the item count passed in is always even.
                painel.Height = coordenadaXY(orientacaoH, categoria, painel.Items.Count, coordenadas, painel.Height)
            Next

            Return painel

        End Function


        ''' <summary>
        ''' Stacks a group's title and category panels inside one wrapper panel and places it in the
        ''' next table row, returning the same report that was passed in.
        ''' </summary>
        Public Function AdicionaATabela(ByVal Componente As PainelObjeto, ByVal acrescentaLinha As Boolean, ByVal relatorioReal As RelatorioCaraterizacaoTurmas) As RelatorioCaraterizacaoTurmas
            'criação do Grupo da Tabela
            Dim grupoTablePaineis As New Telerik.Reporting.TableGroup()
            Dim novaLinha As New Telerik.Reporting.TableBodyRow()

            ' Together with KeepTogether on the wrapper panel, this asks the renderer not to split
            ' one group across a page break.
            grupoTablePaineis.GroupKeepTogether = True

            'Iniciar o painel que vai conter todos os paineis

            Dim panelAgrupador As New Telerik.Reporting.Panel()
            panelAgrupador.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Mm(0), Telerik.Reporting.Drawing.Unit.Mm(0))
            Dim alturaGeralPaineis As Int32 = 0

            'Adição do Título e inserção da coordenada
            panelAgrupador.Items.Add(Componente.Titulo)
            ' 10 mm is reserved at the top for the group title, which CriaPaineis creates 10 mm
            ' tall.
            alturaGeralPaineis = alturaGeralPaineis + 10

            'Retirar cada painel da componente e colocar os prepara pra entrar dentro da tabela
            For Each painelAtual As Telerik.Reporting.Panel In Componente.Paineis

                ' Each panel starts where the previous one ended: two panels 14 and 34 mm tall go
                ' at y = 10 and y = 24, and the running total becomes 58.
                painelAtual.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Mm(0), Telerik.Reporting.Drawing.Unit.Mm(alturaGeralPaineis))
                panelAgrupador.Items.Add(painelAtual)

                ' All panel heights were built with Unit.Mm, so Height.Value is a millimetre
                ' count; adding it into the Int32 keeps the total as whole millimetres.
                alturaGeralPaineis = alturaGeralPaineis + painelAtual.Height.Value
            Next

            'TABELA 
            'Colocar as caracteristicas ao painel que vai conter os paineis
            panelAgrupador.KeepTogether = True

            ' The first group (acrescentaLinha False) fills the single body row made in the constructor.
            ' Later groups append a new row and fill that one, always in column 0.
            If acrescentaLinha = True Then
                relatorioReal.TabelaPaineis.Body.Rows.Add(novaLinha)
            End If

            ' Rows.Count - 1 is the row just appended, or the constructor's starting row on the
            ' first call.
            relatorioReal.TabelaPaineis.Body.SetCellContent(relatorioReal.TabelaPaineis.Body.Rows.Count - 1, 0, panelAgrupador)
            ' Also added to the table's Items, which is where the final font pass in CriaPaineis
            ' looks for the wrapper panels.
            relatorioReal.TabelaPaineis.Items.Add(panelAgrupador)

            ' One child group is added under the single detail row group each time a row is
            ' filled, so groups and rows keep the same count.
            relatorioReal.TabelaPaineis.RowGroups(relatorioReal.TabelaPaineis.RowGroups.Count - 1).ChildGroups.Add(grupoTablePaineis)

            Return relatorioReal

        End Function

        ''' <summary>
        ''' Each call returns a new report. For each group, in Ordem order, it builds one panel per
        ''' category, adds Total and Média boxes where needed, and then runs a font pass over all
        ''' panels. An empty Objetos list gives a report whose table has no content.
        ''' </summary>
        Public Function CriaPaineis(ByVal Objetos As List(Of CaraterizacaoTurmas_DataSource), ByVal orientacaoH As Boolean) As RelatorioCaraterizacaoTurmas


            'Variaveis 
            Dim Posicao As Int16() = New Int16(1) {40, 2}
            ' False only for the first group, so that group reuses the constructor's body row.
            Dim acrescentaLinha As Boolean = False
            Dim relatorioPaineis As New RelatorioCaraterizacaoTurmas
            Dim tempPaineis As PainelObjeto = New PainelObjeto

            ' OrderBy is a stable sort, so groups with equal Ordem keep their order from the list.
            For Each grupo In Objetos.OrderBy(Function(x) x.Ordem)
                'TItulo do objeto
                Dim ObjetoTitulo As New Telerik.Reporting.TextBox()
                ObjetoTitulo.Value = grupo.Titulo
                ' The title box is 40 by 10 mm and bottom-aligned; AdicionaATabela reserves
                ' exactly that 10 mm above the panels.
                ObjetoTitulo.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Mm(40), Telerik.Reporting.Drawing.Unit.Mm(10))
                ObjetoTitulo.Style.VerticalAlign = VerticalAlign.Bottom
                tempPaineis.Titulo = ObjetoTitulo

                For Each categoria In grupo.Itens

                    ' PosicionamentoComponentes changes the array it is given, so each category
                    ' works on a copy and starts again at (40, 2), right of the 40 mm header
                    ' strip.
                    Dim Posicao_Copia As Int16() = Posicao.Clone()

                    'Criação do Painel 
                    Dim painel As New Telerik.Reporting.Panel()
                    painel.Name = categoria.Titulo
                    ' The height starts at 4 mm; coordenadaXY adds 20 or 22 mm per wrap, and 10 mm
                    ' more is added after the Total and Média boxes.
                    painel.Height = Telerik.Reporting.Drawing.Unit.Mm(4)
                    painel.Width = Telerik.Reporting.Drawing.Unit.Mm(190)

                    PersonalizacaoPainel(painel, orientacaoH)
                    ' After this call, Posicao_Copia(1) holds the y of the last row of options,
                    ' which the Total and Média boxes below use so they line up with that row.
                    painel = PosicionamentoComponentes(Posicao_Copia, categoria, painel, orientacaoH)

                    'Colocar o total em cada uma das opções de caraterização
                    'Posicionamento do Total
                    Dim optionTotalMedia As Int16() = New Int16(3) {}
                    ' Landscape: a full row of seven options ends at 229 mm, so Média goes at 230
                    ' (value at 241) and Total at 250 (value at 261), inside the 270 mm panel.
                    If orientacaoH = True Then
                        optionTotalMedia(0) = 250
                        optionTotalMedia(1) = 261
                        optionTotalMedia(2) = 230
                        optionTotalMedia(3) = 241

                        painel.Width = Telerik.Reporting.Drawing.Unit.Mm(270)
                    End If

                    If orientacaoH = False Then
                        ' Portrait: a full row of four options ends at 148 mm, so Média goes at
                        ' 151 (value at 162) and Total at 171 (value at 182).
                        optionTotalMedia(0) = 171
                        optionTotalMedia(1) = 182
                        optionTotalMedia(2) = 151
                        optionTotalMedia(3) = 162
                    End If


                    'Caixa Total
                    If categoria.ExibirTotal = True Then
                        'Legenda Total
                        Dim totalLegenda As TextBox = CreateTextBox("Total", New System.Drawing.Point(optionTotalMedia(0), Posicao_Copia(1)), New System.Drawing.Point(10, 8), True)
                        totalLegenda.Name = "totalLegenda"
                        ' Named so the final font pass leaves it at its own size; the label next
                        ' to it has five characters, so it stays at 8 pt.
                        Dim caixaTotal As Telerik.Reporting.TextBox = CreateTextBox(categoria.Total, New System.Drawing.Point(optionTotalMedia(1), Posicao_Copia(1)), New System.Drawing.Point(6, 10), False)
                        caixaTotal.Name = "valorTotal"

                        painel.Items.Add(totalLegenda)
                        painel.Items.Add(caixaTotal)
                    End If
                    'Caixa Media
                    If categoria.Media <> 0.0 Then
                        'Legenda Media
                        Dim mediaLegenda As Telerik.Reporting.TextBox = CreateTextBox("Média", New System.Drawing.Point(optionTotalMedia(2), Posicao_Copia(1)), New System.Drawing.Point(10, 8), True)
                        mediaLegenda.Name = "mediaLegenda"
                        ' The Média value box is 10 mm wide, wider than the 6 mm Total box.
                        Dim caixaMedia As Telerik.Reporting.TextBox = CreateTextBox(categoria.Media, New System.Drawing.Point(optionTotalMedia(3), Posicao_Copia(1)), New System.Drawing.Point(10, 10), False)
                        caixaMedia.Name = "valorMedia"

                        painel.Items.Add(mediaLegenda)
                        painel.Items.Add(caixaMedia)
                    End If
                    ' Makes room for the last row of 10 mm boxes: with a single row at y = 2, the
                    ' panel becomes 4 + 10 = 14 mm tall.
                    painel.Height = painel.Height + Telerik.Reporting.Drawing.Unit.Mm(10)

                    'Adicionar o cabeçalho do Painel 
                    Dim cabecalhoLinha As Telerik.Reporting.TextBox = CreateTextBox(categoria.Titulo, New Point(0, 0), New Point(40, 0), True)
                    With cabecalhoLinha
                        .Style.Color = Color.Navy
                        .Style.TextAlign = HorizontalAlign.Center
                        .Height = painel.Height
                        .Style.Font.Size = Unit.Point(10)
                        .Style.BackgroundColor = Color.Gainsboro
                    End With

                    ' Overrides any "Caixa…" name given by CreateTextBox, and is one of the names
                    ' the final font pass excludes.
                    cabecalhoLinha.Name = "cabecalhoLinha"
                    painel.Items.Add(cabecalhoLinha)

                    tempPaineis.Paineis.Add(painel)
                Next
                ' After the first group, acrescentaLinha stays True, so every later group gets a
                ' new row; tempPaineis is replaced so panels never carry over to the next group.
                relatorioPaineis = AdicionaATabela(tempPaineis, acrescentaLinha, relatorioPaineis)
                'Adiconar os itens em cada painel reiniciar os paineis com o painelObjeto = novo
                tempPaineis = New PainelObjeto
                acrescentaLinha = True
            Next

            'CHAMAR RELAÇÃO ENTRE OS TAMANHOS

            Dim seccaoDetalhe As ReportItemBase = relatorioPaineis.Items.FirstOrDefault(Function(x) x.Name = "detail")

            ' The steps below only adjust font sizes, so if the detail section is not found the
            ' report is returned as it is.
            If seccaoDetalhe Is Nothing Then Return relatorioPaineis

            ' The first item of the detail section is TabelaPaineis, the only item the constructor
            ' put there.
            Dim tabela As ReportItemBase = seccaoDetalhe.Items.FirstOrDefault()

            If tabela Is Nothing Then Return relatorioPaineis

            ' The table's Panel items are the wrapper panels from AdicionaATabela; caixaTexto is
            ' skipped because it is not a Panel.
            For Each linha In tabela.Items.Where(Function(x) TypeOf x Is Telerik.Reporting.Panel)

                ' Inside each wrapper, only the category panels are visited; the group title is a
                ' TextBox and is skipped.
                For Each painelCategoria In linha.Items.Where(Function(x) TypeOf x Is Telerik.Reporting.Panel)

                    Dim caixasTexto As IEnumerable(Of Telerik.Reporting.TextBox) = painelCategoria.Items.Where(Function(x) TypeOf x Is Telerik.Reporting.TextBox).Select(Function(t) DirectCast(t, Telerik.Reporting.TextBox))

                    ' If any box in a category is at 6 pt, every other box in that panel is set to
                    ' 6 pt, except the Total, Média and header boxes. For example, one 9-character
                    ' label shrinks all labels and values in that panel.
                    If caixasTexto.Where(Function(x) x.Style.Font.Size = Unit.Point(6)).Count > 0 Then
                        caixasTexto.Where(Function(x) x.Style.Font.Size <> Unit.Point(6) AndAlso Not {"totalLegenda", "valorTotal", "mediaLegenda", "valorMedia", "cabecalhoLinha"}.Contains(x.Name)).ToList().ForEach(Sub(x) x.Style.Font.Size = Unit.Point(6))
                    End If

                Next

            Next

            ' Returns the report with the body filled; the header and footer are still empty until
            ' LayoutReport is applied.
            Return relatorioPaineis

        End Function

    End Class
#End Region

End Class
