' Stand-in for Telerik Reporting (a commercial report engine that no registry here serves):
' renders a report as a plain PDF. A4 pages inside the margins, the page header at the top and
' the page footer at the bottom of each page, the detail section's table rows in between, a row
' that no longer fits starting a new page. Text in Helvetica (WinAnsiEncoding), pictures as JPEG.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports Telerik.Reporting.Drawing

Namespace Global.Telerik.Reporting.Processing

    Public Class ReportProcessor
        ''' <summary>Only the "PDF" format is rendered; deviceInfo is not read.</summary>
        Public Function RenderReport(format As String, reportSource As InstanceReportSource, deviceInfo As Hashtable) As RenderingResult
            ' Formats other than PDF throw here, whereas Telerik Reporting's ReportProcessor also
            ' renders others such as XLSX, DOCX and images.
            If Not String.Equals(format, "PDF", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Only PDF is rendered, not " & format)
            Return New RenderingResult(New PdfRenderer(reportSource.ReportDocument).Render())
        End Function
    End Class

    Public Class RenderingResult
        Friend Sub New(documentBytes As Byte())
            Me.DocumentBytes = documentBytes
        End Sub

        Public ReadOnly Property DocumentBytes As Byte()
    End Class

    Friend Class PdfRenderer
        Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding("iso-8859-1")
        ' Helvetica's widths, in thousandths of the font size, of the characters 32 to 126.
        Private Shared ReadOnly Larguras As Integer() = ("278 278 355 556 556 889 667 191 333 333 389 584 278 333 278 278 " &
            "556 556 556 556 556 556 556 556 556 556 278 278 584 584 584 556 1015 667 667 722 722 667 611 778 722 278 500 " &
            "667 556 833 722 778 667 778 722 667 611 722 667 944 667 667 611 278 278 278 469 556 333 556 556 500 556 556 " &
            "278 556 556 222 222 500 222 833 556 556 556 556 333 500 278 556 500 722 500 500 500 334 260 334 584").Split(" "c).Select(AddressOf Integer.Parse).ToArray()

        Private ReadOnly relatorio As Report
        Private ReadOnly larguraPagina, alturaPagina As Double
        ' Object n of the file is objetos(n - 1); 1 to 4 are the catalogue, the page tree, the font
        ' and the resources that every page shares.
        Private ReadOnly objetos As New List(Of Byte())
        Private ReadOnly imagens As New Dictionary(Of PictureBox, Integer)
        Private conteudo As StringBuilder
        Private pagina, paginas As Integer

        Public Sub New(relatorio As Report)
            Me.relatorio = relatorio
            ' A4 is the only PaperKind that the report uses.
            larguraPagina = Unit.Mm(210).Points
            alturaPagina = Unit.Mm(297).Points
            If relatorio.PageSettings.Landscape Then
                larguraPagina = Unit.Mm(297).Points
                alturaPagina = Unit.Mm(210).Points
            End If
        End Sub

        Public Function Render() As Byte()
            Dim margens = relatorio.PageSettings.Margins
            Dim cabecalho = relatorio.Items.OfType(Of PageHeaderSection)().FirstOrDefault()
            Dim detalhe = relatorio.Items.OfType(Of DetailSection)().FirstOrDefault()
            Dim rodape = relatorio.Items.OfType(Of PageFooterSection)().FirstOrDefault()
            Dim topo = margens.Top.Points + If(cabecalho Is Nothing, 0, cabecalho.Height.Points)
            Dim yRodape = alturaPagina - margens.Bottom.Points - If(rodape Is Nothing, 0, rodape.Height.Points)

            ' Each page of the body is a list of items, each with the place to draw it.
            Dim corpo As New List(Of List(Of Tuple(Of ReportItemBase, Double, Double)))
            Dim itensPagina As New List(Of Tuple(Of ReportItemBase, Double, Double))
            corpo.Add(itensPagina)
            For Each item In If(detalhe Is Nothing, Enumerable.Empty(Of ReportItemBase)(), detalhe.Items)
                Dim x = margens.Left.Points + item.Location.X.Points
                Dim y = topo + item.Location.Y.Points
                Dim tabela = TryCast(item, Table)
                If tabela Is Nothing Then
                    itensPagina.Add(Tuple.Create(item, x, y))
                    Continue For
                End If
                ' Only Body.Rows are drawn, each once; RowGroups and ColumnGroups are never read,
                ' whereas Telerik Reporting lays the table out through its groups.
                For Each linha In tabela.Body.Rows
                    Dim altura = linha.Height.Points
                    For Each celula In linha.Cells.Values
                        altura = Math.Max(altura, AlturaConteudo(celula))
                    Next
                    ' Pages break only between table rows and KeepTogether is not read, unlike
                    ' Telerik Reporting, which keeps such an item on one page where it can.
                    If y + altura > yRodape AndAlso itensPagina.Count > 0 Then
                        itensPagina = New List(Of Tuple(Of ReportItemBase, Double, Double))
                        corpo.Add(itensPagina)
                        y = topo
                    End If
                    Dim xCelula = x
                    For coluna = 0 To tabela.Body.Columns.Count - 1
                        If linha.Cells.ContainsKey(coluna) Then itensPagina.Add(Tuple.Create(linha.Cells(coluna), xCelula, y))
                        xCelula += tabela.Body.Columns(coluna).Width.Points
                    Next
                    y += altura
                Next
            Next

            For i = 1 To 4
                objetos.Add(Nothing)
            Next
            paginas = corpo.Count
            Dim folhas As New List(Of String)
            For pagina = 1 To paginas
                conteudo = New StringBuilder()
                Fundo(relatorio.Style, 0, 0, larguraPagina, alturaPagina)
                Desenha(cabecalho, margens.Left.Points, margens.Top.Points, Nothing)
                For Each colocado In corpo(pagina - 1)
                    Desenha(colocado.Item1, colocado.Item2, colocado.Item3, If(detalhe Is Nothing, Nothing, detalhe.Style.Font.Size))
                Next
                Desenha(rodape, margens.Left.Points, yRodape, Nothing)
                Dim fluxo = AdicionaFluxo("", Latin1.GetBytes(conteudo.ToString()))
                folhas.Add(Adiciona(Latin1.GetBytes("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & N(larguraPagina) & " " & N(alturaPagina) & "] /Resources 4 0 R /Contents " & fluxo & " 0 R >>")) & " 0 R")
            Next
            objetos(0) = Latin1.GetBytes("<< /Type /Catalog /Pages 2 0 R >>")
            objetos(1) = Latin1.GetBytes("<< /Type /Pages /Kids [" & String.Join(" ", folhas) & "] /Count " & paginas & " >>")
            ' Every text is set in Helvetica whatever the style's font, unlike Telerik Reporting,
            ' which uses the font named in the item's style.
            objetos(2) = Latin1.GetBytes("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
            objetos(3) = Latin1.GetBytes("<< /Font << /F1 3 0 R >> /XObject << " & String.Join(" ", imagens.Values.Select(Function(n) "/Im" & n & " " & n & " 0 R")) & " >> >>")
            Return Ficheiro()
        End Function

        Private Function Ficheiro() As Byte()
            Using saida As New MemoryStream()
                Dim escreve = Sub(texto As String)
                                  Dim bytes = Latin1.GetBytes(texto)
                                  saida.Write(bytes, 0, bytes.Length)
                              End Sub
                escreve("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
                Dim posicoes As New List(Of Long)
                For i = 0 To objetos.Count - 1
                    posicoes.Add(saida.Position)
                    escreve((i + 1) & " 0 obj" & vbLf)
                    saida.Write(objetos(i), 0, objetos(i).Length)
                    escreve(vbLf & "endobj" & vbLf)
                Next
                Dim xref = saida.Position
                escreve("xref" & vbLf & "0 " & (objetos.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
                For Each posicao In posicoes
                    escreve(posicao.ToString("D10") & " 00000 n " & vbLf)
                Next
                escreve("trailer" & vbLf & "<< /Size " & (objetos.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
                Return saida.ToArray()
            End Using
        End Function

        Private Function Adiciona(corpo As Byte()) As Integer
            objetos.Add(corpo)
            Return objetos.Count
        End Function

        ''' <summary>Adds a stream object: the dictionary's entries, its Length, then the data.</summary>
        Private Function AdicionaFluxo(entradas As String, dados As Byte()) As Integer
            Return Adiciona(Latin1.GetBytes("<< " & entradas & "/Length " & dados.Length & " >>" & vbLf & "stream" & vbLf).Concat(dados).Concat(Latin1.GetBytes(vbLf & "endstream")).ToArray())
        End Function

        Private Shared Function N(valor As Double) As String
            Return valor.ToString("0.###", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>An item is as tall as its Height or its lowest child, whichever is more.</summary>
        Private Shared Function AlturaConteudo(item As ReportItemBase) As Double
            Dim altura = item.Height.Points
            For Each filho In item.Items
                altura = Math.Max(altura, filho.Location.Y.Points + AlturaConteudo(filho))
            Next
            Return altura
        End Function

        ''' <summary>Draws an item with its top left corner at (x, y) points from the page's top left,
        ''' then its children. tamanho is the font size that an item with none takes.</summary>
        Private Sub Desenha(item As ReportItemBase, x As Double, y As Double, tamanho As Unit)
            If item Is Nothing Then Return
            If item.Style.Font.Size.Value <> 0 Then tamanho = item.Style.Font.Size
            Dim largura = item.Width.Points, altura = AlturaConteudo(item)
            Fundo(item.Style, x, y, largura, altura)
            With item.Style
                Borda(.BorderStyle.Top, .BorderColor.Top, .BorderWidth.Top, x, y, x + largura, y)
                Borda(.BorderStyle.Right, .BorderColor.Right, .BorderWidth.Right, x + largura, y, x + largura, y + altura)
                Borda(.BorderStyle.Bottom, .BorderColor.Bottom, .BorderWidth.Bottom, x, y + altura, x + largura, y + altura)
                Borda(.BorderStyle.Left, .BorderColor.Left, .BorderWidth.Left, x, y, x, y + altura)
            End With
            If TypeOf item Is TextBox Then Texto(DirectCast(item, TextBox), x, y, largura, altura, If(tamanho.Value <> 0, tamanho.Points, 10))
            If TypeOf item Is PictureBox Then Imagem(DirectCast(item, PictureBox), x, y, largura, altura)
            For Each filho In item.Items
                Desenha(filho, x + filho.Location.X.Points, y + filho.Location.Y.Points, tamanho)
            Next
        End Sub

        Private Function Cor(c As System.Drawing.Color, operador As String) As String
            Return N(c.R / 255) & " " & N(c.G / 255) & " " & N(c.B / 255) & " " & operador & vbLf
        End Function

        Private Sub Fundo(estilo As Style, x As Double, y As Double, largura As Double, altura As Double)
            If estilo.BackgroundColor.A = 0 Then Return
            conteudo.Append(Cor(estilo.BackgroundColor, "rg"))
            conteudo.Append(N(x) & " " & N(alturaPagina - y - altura) & " " & N(largura) & " " & N(altura) & " re f" & vbLf)
        End Sub

        Private Sub Borda(tipo As BorderType, c As System.Drawing.Color, espessura As Unit, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            If tipo = BorderType.None Then Return
            conteudo.Append(Cor(c, "RG") & N(espessura.Points) & " w" & vbLf)
            conteudo.Append(N(x1) & " " & N(alturaPagina - y1) & " m " & N(x2) & " " & N(alturaPagina - y2) & " l S" & vbLf)
        End Sub

        Private Shared Function Medida(texto As String, pontos As Double) As Double
            Dim milesimos = 0
            For Each c In texto
                Dim basico = c.ToString().Normalize(NormalizationForm.FormD)(0)
                milesimos += If(basico >= " "c AndAlso basico <= "~"c, Larguras(AscW(basico) - 32), 556)
            Next
            Return milesimos * pontos / 1000
        End Function

        Private Shared Function Linhas(texto As String, pontos As Double, largura As Double) As List(Of String)
            Dim resultado As New List(Of String)
            For Each paragrafo In texto.Replace(vbCrLf, vbLf).Split(ChrW(10))
                Dim linha = ""
                For Each palavra In paragrafo.Split(" "c)
                    Dim maior = If(linha = "", palavra, linha & " " & palavra)
                    If linha <> "" AndAlso Medida(maior, pontos) > largura Then
                        resultado.Add(linha)
                        linha = palavra
                    Else
                        linha = maior
                    End If
                Next
                resultado.Add(linha)
            Next
            Return resultado
        End Function

        ''' <summary>The padding of the item's own style, else that of the first style rule that matches it.</summary>
        Private Function Margem(item As ReportItemBase) As Sides(Of Unit)
            ' Only Padding comes from the style rules here; Telerik Reporting applies every
            ' property that a matching rule's style sets.
            Dim regra = relatorio.StyleSheet.FirstOrDefault(Function(r) r.Selectors.Any(Function(s) s.Matches(item)))
            If regra Is Nothing OrElse item.Style.Padding.Left.Value <> 0 OrElse item.Style.Padding.Right.Value <> 0 Then Return item.Style.Padding
            Return regra.Style.Padding
        End Function

        Private Sub Texto(caixa As TextBox, x As Double, y As Double, largura As Double, altura As Double, pontos As Double)
            ' Only these two embedded expressions are filled in; Telerik Reporting evaluates any
            ' expression between braces, such as fields and functions.
            Dim valor = If(caixa.Value, "").Replace("{PageNumber}", pagina.ToString()).Replace("{PageCount}", paginas.ToString())
            Dim padding = Margem(caixa)
            Dim esquerda = padding.Left.Points, direita = padding.Right.Points
            Dim texto = Linhas(valor, pontos, If(caixa.Multiline, largura - esquerda - direita, Double.MaxValue))
            Dim entrelinha = pontos * 1.2
            Dim topo = y
            If caixa.Style.VerticalAlign = VerticalAlign.Middle Then topo = y + (altura - texto.Count * entrelinha) / 2
            If caixa.Style.VerticalAlign = VerticalAlign.Bottom Then topo = y + altura - texto.Count * entrelinha
            conteudo.Append(Cor(caixa.Style.Color, "rg"))
            For i = 0 To texto.Count - 1
                Dim xLinha = x + esquerda
                If caixa.Style.TextAlign = HorizontalAlign.Center Then xLinha = x + (largura - Medida(texto(i), pontos)) / 2
                If caixa.Style.TextAlign = HorizontalAlign.Right Then xLinha = x + largura - direita - Medida(texto(i), pontos)
                Dim linhaBase = topo + i * entrelinha + pontos * 0.9
                ' Characters above 255 print as a question mark because only the standard font's
                ' single-byte encoding is used; Telerik Reporting embeds fonts, so such text shows
                ' as written.
                Dim escapado = New String(texto(i).Select(Function(c) If(AscW(c) > 255, "?"c, c)).ToArray()).Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")
                conteudo.Append("BT /F1 " & N(pontos) & " Tf " & N(xLinha) & " " & N(alturaPagina - linhaBase) & " Td (" & escapado & ") Tj ET" & vbLf)
            Next
        End Sub

        ''' <summary>The picture, re-encoded as JPEG once per box, scaled to fit the box and centred in it.</summary>
        Private Sub Imagem(caixa As PictureBox, x As Double, y As Double, largura As Double, altura As Double)
            Dim figura = TryCast(caixa.Value, System.Drawing.Image)
            If figura Is Nothing Then Return
            Dim numero As Integer
            If Not imagens.TryGetValue(caixa, numero) Then
                Using jpeg As New MemoryStream()
                    figura.Save(jpeg, System.Drawing.Imaging.ImageFormat.Jpeg)
                    numero = AdicionaFluxo("/Type /XObject /Subtype /Image /Width " & figura.Width & " /Height " & figura.Height &
                        " /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode ", jpeg.ToArray())
                End Using
                imagens(caixa) = numero
            End If
            Dim escala = Math.Min(largura / figura.Width, altura / figura.Height)
            Dim w = figura.Width * escala, h = figura.Height * escala
            conteudo.Append("q " & N(w) & " 0 0 " & N(h) & " " & N(x + (largura - w) / 2) & " " & N(alturaPagina - y - (altura + h) / 2) & " cm /Im" & numero & " Do Q" & vbLf)
        End Sub
    End Class

End Namespace
