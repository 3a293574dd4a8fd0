''' <summary>
''' One group of a class's characterization: a title over its categories. CriaPaineis lays the
''' groups out in Ordem order, one table row each.
''' </summary>
Public Class CaraterizacaoTurmas_DataSource

    Public Property Ordem As Integer

    Public Property Titulo As String

    Public Property Itens As New List(Of CategoriaCaraterizacao)

End Class
