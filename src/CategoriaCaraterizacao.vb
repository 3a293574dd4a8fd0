''' <summary>
''' One category of a group, drawn as a bordered panel: its options' counts, the Total when
''' ExibirTotal is True and the Média when Media is not 0.
''' </summary>
Public Class CategoriaCaraterizacao

    Public Property Titulo As String

    Public Property Opcoes As New List(Of OpcaoCaraterizacao)

    Public Property ExibirTotal As Boolean

    Public Property Total As Integer

    Public Property Media As Double

    Public Class OpcaoCaraterizacao

        Public Property Designacao As String

        Public Property Valor As Integer

    End Class

End Class
