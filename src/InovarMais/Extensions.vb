Namespace Global.InovarMais.Core.Extensions

    Public Module ByteArrayExtensions

        ''' <summary>
        ''' The picture's bytes (JPEG or PNG) read into an Image. Nothing gives Nothing, so a missing
        ''' logo leaves its PictureBox empty.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension>
        Public Function ToImage(bytes As Byte()) As System.Drawing.Image
            If bytes Is Nothing Then Return Nothing
            Return System.Drawing.Image.FromStream(New System.IO.MemoryStream(bytes))
        End Function

    End Module

End Namespace

Namespace Global.InovarMais.Reporting

    Public Module ReportExtensions

        ''' <summary>
        ''' The report rendered as PDF bytes.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension>
        Public Function ToPDF(report As Telerik.Reporting.Report) As Byte()
            Return New Telerik.Reporting.Processing.ReportProcessor().RenderReport("PDF", New Telerik.Reporting.InstanceReportSource With {.ReportDocument = report}, Nothing).DocumentBytes
        End Function

    End Module

End Namespace
