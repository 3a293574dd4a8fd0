' Stand-in for Telerik Reporting (a commercial report engine that no registry here serves):
' a table of body rows and columns whose cells hold one item each, kept plain.
Imports Telerik.Reporting.Drawing

Namespace Global.Telerik.Reporting

    Public Class Table
        Inherits ReportItemBase

        Public ReadOnly Property Body As New TableBody

        Public ReadOnly Property ColumnGroups As New List(Of TableGroup)

        Public ReadOnly Property RowGroups As New List(Of TableGroup)
    End Class

    Public Class TableBody
        Public ReadOnly Property Columns As New List(Of TableBodyColumn)

        Public ReadOnly Property Rows As New List(Of TableBodyRow)

        Public Sub SetCellContent(rowIndex As Integer, columnIndex As Integer, item As ReportItemBase)
            Rows(rowIndex).Cells(columnIndex) = item
        End Sub
    End Class

    Public Class TableBodyColumn
        Public Sub New(width As Unit)
            Me.Width = width
        End Sub

        Public Property Width As Unit
    End Class

    Public Class TableBodyRow
        ''' <summary>The item of each cell, by column index.</summary>
        Friend ReadOnly Cells As New Dictionary(Of Integer, ReportItemBase)

        Public Sub New()
        End Sub

        Public Sub New(height As Unit)
            Me.Height = height
        End Sub

        ''' <summary>The least height; a taller cell item makes the row taller.</summary>
        Public Property Height As Unit
    End Class

    Public Class TableGroup
        Public Property Name As String

        Public ReadOnly Property Groupings As New List(Of Grouping)

        Public ReadOnly Property ChildGroups As New List(Of TableGroup)

        Public Property GroupKeepTogether As Boolean
    End Class

    Public Class Grouping
        Public Sub New(expression As String)
            Me.Expression = expression
        End Sub

        Public Property Expression As String
    End Class

End Namespace
