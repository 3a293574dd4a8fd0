''' <summary>
''' One group on its way into the table: its title and a panel per category.
''' </summary>
Public Class PainelObjeto

    Public Property Titulo As Telerik.Reporting.TextBox

    Public Property Paineis As New List(Of Telerik.Reporting.Panel)

End Class
