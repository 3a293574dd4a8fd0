' Stand-in for Telerik Reporting (a commercial report engine that no registry here serves):
' the drawing types that the report sets, written from this project's calls and kept plain.

Namespace Global.Telerik.Reporting.Drawing

    ''' <summary>
    ''' Telerik Reporting's UnitType also has units such as Inch and Percent, which this stub lacks.
    ''' </summary>
    Public Enum UnitType
        Pixel
        Point
        Mm
        Cm
    End Enum

    ''' <summary>A length; Value is in its own Type.</summary>
    Public Structure Unit
        Public Sub New(value As Double, type As UnitType)
            Me.Value = value
            Me.Type = type
        End Sub

        Public ReadOnly Property Value As Double

        Public ReadOnly Property Type As UnitType

        Public Shared Function Cm(value As Double) As Unit
            Return New Unit(value, UnitType.Cm)
        End Function

        Public Shared Function Mm(value As Double) As Unit
            Return New Unit(value, UnitType.Mm)
        End Function

        Public Shared Function Point(value As Double) As Unit
            Return New Unit(value, UnitType.Point)
        End Function

        Private Shared Function PointsPer(type As UnitType) As Double
            Select Case type
                Case UnitType.Point : Return 1
                Case UnitType.Mm : Return 72 / 25.4
                Case UnitType.Cm : Return 720 / 25.4
                Case Else : Return 0.75
            End Select
        End Function

        Friend ReadOnly Property Points As Double
            Get
                Return Value * PointsPer(Type)
            End Get
        End Property

        ''' <summary>The sum is in the left operand's unit.</summary>
        Public Shared Operator +(a As Unit, b As Unit) As Unit
            If a.Type = b.Type Then Return New Unit(a.Value + b.Value, a.Type)
            Return New Unit(a.Value + b.Points / PointsPer(a.Type), a.Type)
        End Operator

        Public Shared Operator =(a As Unit, b As Unit) As Boolean
            Return Math.Abs(a.Points - b.Points) < 0.000001
        End Operator

        Public Shared Operator <>(a As Unit, b As Unit) As Boolean
            Return Not a = b
        End Operator
    End Structure

    Public Structure PointU
        Public Sub New(x As Unit, y As Unit)
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property X As Unit

        Public ReadOnly Property Y As Unit
    End Structure

    Public Structure SizeU
        Public Sub New(width As Unit, height As Unit)
            Me.Width = width
            Me.Height = height
        End Sub

        Public ReadOnly Property Width As Unit

        Public ReadOnly Property Height As Unit
    End Structure

    Public Class MarginsU
        Public Sub New(left As Unit, right As Unit, top As Unit, bottom As Unit)
            Me.Left = left
            Me.Right = right
            Me.Top = top
            Me.Bottom = bottom
        End Sub

        Public Property Left As Unit

        Public Property Right As Unit

        Public Property Top As Unit

        Public Property Bottom As Unit
    End Class

    Public Enum BorderType
        None
        Solid
    End Enum

    Public Enum HorizontalAlign
        Left
        Center
        Right
    End Enum

    Public Enum VerticalAlign
        Top
        Middle
        Bottom
    End Enum

    ''' <summary>
    ''' Telerik Reporting's ImageSizeMode also has modes such as Stretch and AutoSize; this stub has
    ''' only ScaleProportional.
    ''' </summary>
    Public Enum ImageSizeMode
        ScaleProportional
    End Enum

    ''' <summary>One value per side; a side that was never set takes Default.</summary>
    Public Class Sides(Of T As Structure)
        Private _top, _right, _bottom, _left As T?

        Public Sub New(valorPadrao As T)
            [Default] = valorPadrao
        End Sub

        Public Property [Default] As T

        Public Property Top As T
            Get
                Return If(_top, [Default])
            End Get
            Set(value As T)
                _top = value
            End Set
        End Property

        Public Property Right As T
            Get
                Return If(_right, [Default])
            End Get
            Set(value As T)
                _right = value
            End Set
        End Property

        Public Property Bottom As T
            Get
                Return If(_bottom, [Default])
            End Get
            Set(value As T)
                _bottom = value
            End Set
        End Property

        Public Property Left As T
            Get
                Return If(_left, [Default])
            End Get
            Set(value As T)
                _left = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Telerik Reporting's Font also carries Name, Bold and Italic; this stub holds only Size.
    ''' </summary>
    Public Class Font
        ''' <summary>A zero Size is unset: the item takes its container's.</summary>
        Public Property Size As Unit
    End Class

    Public Class Style
        Public Property BackgroundColor As System.Drawing.Color

        Public Property Color As System.Drawing.Color = System.Drawing.Color.Black

        Public Property TextAlign As HorizontalAlign

        Public Property VerticalAlign As VerticalAlign

        Public ReadOnly Property BorderStyle As New Sides(Of BorderType)(BorderType.None)

        Public ReadOnly Property BorderColor As New Sides(Of System.Drawing.Color)(System.Drawing.Color.Black)

        Public ReadOnly Property BorderWidth As New Sides(Of Unit)(Unit.Point(1))

        Public ReadOnly Property Padding As New Sides(Of Unit)(Unit.Point(0))

        Public ReadOnly Property Font As New Font
    End Class

    Public Interface ISelector
        Function Matches(item As ReportItemBase) As Boolean
    End Interface

    Public Class TypeSelector
        Implements ISelector

        Private ReadOnly tipo As Type

        Public Sub New(type As Type)
            tipo = type
        End Sub

        Public Function Matches(item As ReportItemBase) As Boolean Implements ISelector.Matches
            Return tipo.IsInstanceOfType(item)
        End Function
    End Class

    ''' <summary>Style given to every item that one of the Selectors matches.</summary>
    Public Class StyleRule
        Public ReadOnly Property Selectors As New List(Of ISelector)

        Public ReadOnly Property Style As New Style
    End Class

End Namespace
