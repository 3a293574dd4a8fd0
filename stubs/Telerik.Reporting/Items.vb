' Stand-in for Telerik Reporting (a commercial report engine that no registry here serves):
' the report, its sections and items, written from this project's calls and kept plain.
Imports Telerik.Reporting.Drawing

Namespace Global.Telerik.Reporting

    Public Class ReportItemBase
        Friend Parent As ReportItemBase

        Public Sub New()
            Items = New ItemCollection(Me)
        End Sub

        Public Property Name As String

        Public ReadOnly Property Items As ItemCollection

        Public Property Location As PointU

        Public Property Size As SizeU

        Public Property Width As Unit
            Get
                Return Size.Width
            End Get
            Set(value As Unit)
                Size = New SizeU(value, Size.Height)
            End Set
        End Property

        Public Property Height As Unit
            Get
                Return Size.Height
            End Get
            Set(value As Unit)
                Size = New SizeU(Size.Width, value)
            End Set
        End Property

        Public ReadOnly Property Style As New Style
    End Class

    ''' <summary>An item sits in one collection at a time: adding it again, here or elsewhere, moves it.</summary>
    Public Class ItemCollection
        Inherits System.Collections.ObjectModel.Collection(Of ReportItemBase)

        Private ReadOnly dono As ReportItemBase

        Friend Sub New(dono As ReportItemBase)
            Me.dono = dono
        End Sub

        Public Sub AddRange(items As IEnumerable(Of ReportItemBase))
            For Each elemento In items
                Add(elemento)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As ReportItemBase)
            If item.Parent IsNot Nothing Then item.Parent.Items.Remove(item)
            item.Parent = dono
            MyBase.InsertItem(Math.Min(index, Count), item)
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub
    End Class

    Public Class Report
        Inherits ReportItemBase
        Implements System.ComponentModel.ISupportInitialize

        Public ReadOnly Property PageSettings As New PageSettings

        Public ReadOnly Property StyleSheet As New List(Of StyleRule)

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class PageSettings
        Public Property Margins As New MarginsU(Unit.Mm(25.4), Unit.Mm(25.4), Unit.Mm(25.4), Unit.Mm(25.4))

        Public Property PaperKind As System.Drawing.Printing.PaperKind = System.Drawing.Printing.PaperKind.A4

        Public Property Landscape As Boolean
    End Class

    Public Class PageHeaderSection
        Inherits ReportItemBase
    End Class

    Public Class DetailSection
        Inherits ReportItemBase
    End Class

    Public Class PageFooterSection
        Inherits ReportItemBase
    End Class

    Public Class TextItemBase
        Inherits ReportItemBase
    End Class

    Public Class TextBox
        Inherits TextItemBase

        ''' <summary>Text shown; {PageNumber} and {PageCount} are filled in for each page.</summary>
        Public Property Value As String

        ''' <summary>When True the words wrap to the box width.</summary>
        Public Property Multiline As Boolean
    End Class

    ''' <summary>
    ''' This stub's HtmlTextBox has no Value, so it shows nothing, unlike Telerik Reporting's, which
    ''' renders the HTML text held in its Value.
    ''' </summary>
    Public Class HtmlTextBox
        Inherits TextItemBase
    End Class

    Public Class Panel
        Inherits ReportItemBase

        Public Property KeepTogether As Boolean
    End Class

    Public Class PictureBox
        Inherits ReportItemBase

        ''' <summary>A System.Drawing.Image, or Nothing for an empty box.</summary>
        Public Property Value As Object

        ''' <summary>
        ''' This stub's renderer never reads Sizing and always scales the picture proportionally,
        ''' whereas Telerik Reporting sizes it by the chosen mode.
        ''' </summary>
        Public Property Sizing As ImageSizeMode

        Public Property MimeType As String
    End Class

    Public Class InstanceReportSource
        Public Property ReportDocument As Report
    End Class

End Namespace
