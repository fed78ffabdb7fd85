' Stand-in for Microsoft.VisualBasic.PowerPacks (not to be had here): the ShapeContainer control and
' the LineShape and RectangleShape members that the forms of 031, 037 and 044 use, drawn with GDI+.

Namespace Microsoft.VisualBasic.PowerPacks

    Public Enum FillGradientStyle
        None
        Horizontal
    End Enum

    ''' <summary>A control that draws the shapes of its Shapes collection.</summary>
    Public Class ShapeContainer
        Inherits UserControl

        Public ReadOnly Property Shapes As ShapeCollection

        Public Sub New()
            Shapes = New ShapeCollection(Me)
            SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer, True)
            BackColor = Color.Transparent
        End Sub

        ''' <summary>Shapes show behind the other controls of the container: it stays at the back of their z-order.</summary>
        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If Parent Is Nothing Then Return
            SendToBack()
            AddHandler Parent.ControlAdded, Sub() SendToBack()
        End Sub

        Private Function ShapeEn(p As Point) As Shape
            Return Shapes.Reverse().FirstOrDefault(Function(s) s.Visible AndAlso s.Contiene(p))
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Dim s As Shape = ShapeEn(e.Location)
            If s IsNot Nothing Then s.LanzarMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim s As Shape = ShapeEn(e.Location)
            If s IsNot Nothing Then s.LanzarClick(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            For Each s As Shape In Shapes
                If s.Visible Then s.Dibujar(e.Graphics)
            Next
        End Sub
    End Class

    Public Class ShapeCollection
        Implements IEnumerable(Of Shape), IDisposable

        Private ReadOnly m_Contenedor As ShapeContainer
        Private ReadOnly m_Shapes As New List(Of Shape)

        Friend Sub New(contenedor As ShapeContainer)
            m_Contenedor = contenedor
        End Sub

        Public Sub AddRange(shapes As Shape())
            For Each s As Shape In shapes
                s.Parent = m_Contenedor
                m_Shapes.Add(s)
            Next
            m_Contenedor.Invalidate()
        End Sub

        Public Sub Clear()
            For Each s As Shape In m_Shapes
                s.Parent = Nothing
            Next
            m_Shapes.Clear()
            m_Contenedor.Invalidate()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Shape) Implements IEnumerable(Of Shape).GetEnumerator
            Return m_Shapes.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Shapes.GetEnumerator()
        End Function
    End Class

    Public MustInherit Class Shape
        Inherits Component

        Private m_BorderColor As Color = SystemColors.WindowText
        Private m_BorderStyle As DashStyle = DashStyle.Solid
        Private m_Visible As Boolean = True

        Public Property Name As String
        ''' <summary>
        ''' Anchor is only stored: nothing in this stub reads it, so shapes keep their position and
        ''' size when the container is resized, unlike PowerPacks, where an anchored shape moves or
        ''' stretches with its container.
        ''' </summary>
        Public Property Anchor As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left
        Public Property Parent As ShapeContainer

        Public Property BorderColor As Color
            Get
                Return m_BorderColor
            End Get
            Set(value As Color)
                m_BorderColor = value : Redibujar()
            End Set
        End Property

        Public Property BorderStyle As DashStyle
            Get
                Return m_BorderStyle
            End Get
            Set(value As DashStyle)
                m_BorderStyle = value : Redibujar()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value : Redibujar()
            End Set
        End Property

        Public Event Click As EventHandler
        Public Event MouseDown As MouseEventHandler

        Friend Sub LanzarClick(e As EventArgs)
            RaiseEvent Click(Me, e)
        End Sub

        Friend Sub LanzarMouseDown(e As MouseEventArgs)
            RaiseEvent MouseDown(Me, e)
        End Sub

        ''' <summary>Whether a point of the container falls on the shape (for its mouse events).</summary>
        Friend Overridable Function Contiene(p As Point) As Boolean
            Return False
        End Function

        Protected Sub Redibujar()
            If Parent IsNot Nothing Then Parent.Invalidate()
        End Sub

        Protected Function Lapiz() As Pen
            Return New Pen(BorderColor) With {.DashStyle = BorderStyle}
        End Function

        Friend MustOverride Sub Dibujar(g As Graphics)
    End Class

    ''' <summary>
    ''' LineShape keeps the base Contiene, which returns False, so in this stub a line never raises
    ''' Click or MouseDown, unlike PowerPacks, where clicking on the line raises them.
    ''' </summary>
    Public Class LineShape
        Inherits Shape

        ''' <summary>
        ''' X1, Y1, X2 and Y2 are plain properties that do not call Redibujar, so setting them does
        ''' not repaint the container; only StartPoint and EndPoint do. PowerPacks repaints the line
        ''' when any coordinate changes.
        ''' </summary>
        Public Property X1 As Integer
        Public Property Y1 As Integer
        Public Property X2 As Integer
        Public Property Y2 As Integer

        Public Property StartPoint As Point
            Get
                Return New Point(X1, Y1)
            End Get
            Set(value As Point)
                X1 = value.X : Y1 = value.Y : Redibujar()
            End Set
        End Property

        Public Property EndPoint As Point
            Get
                Return New Point(X2, Y2)
            End Get
            Set(value As Point)
                X2 = value.X : Y2 = value.Y : Redibujar()
            End Set
        End Property

        Friend Overrides Sub Dibujar(g As Graphics)
            Using p As Pen = Lapiz()
                g.DrawLine(p, X1, Y1, X2, Y2)
            End Using
        End Sub
    End Class

    Public Class RectangleShape
        Inherits Shape

        Private m_Bounds As Rectangle

        ''' <summary>A disabled shape raises no mouse events.</summary>
        Public Property Enabled As Boolean = True
        ''' <summary>
        ''' Enabled, FillColor, FillGradientColor and FillGradientStyle do not call Redibujar, so a
        ''' change shows only at the next repaint caused by something else, unlike PowerPacks, which
        ''' repaints the shape when these change.
        ''' </summary>
        Public Property FillColor As Color = Color.White
        Public Property FillGradientColor As Color = Color.Navy
        Public Property FillGradientStyle As FillGradientStyle

        Public Property Location As Point
            Get
                Return m_Bounds.Location
            End Get
            Set(value As Point)
                m_Bounds.Location = value : Redibujar()
            End Set
        End Property

        Public Property Size As Size
            Get
                Return m_Bounds.Size
            End Get
            Set(value As Size)
                m_Bounds.Size = value : Redibujar()
            End Set
        End Property

        Public Property Left As Integer
            Get
                Return m_Bounds.X
            End Get
            Set(value As Integer)
                Location = New Point(value, m_Bounds.Y)
            End Set
        End Property

        Public Property Top As Integer
            Get
                Return m_Bounds.Y
            End Get
            Set(value As Integer)
                Location = New Point(m_Bounds.X, value)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_Bounds.Width
            End Get
            Set(value As Integer)
                Size = New Size(value, m_Bounds.Height)
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return m_Bounds.Height
            End Get
            Set(value As Integer)
                Size = New Size(m_Bounds.Width, value)
            End Set
        End Property

        Friend Overrides Function Contiene(p As Point) As Boolean
            Return Enabled AndAlso m_Bounds.Contains(p)
        End Function

        Friend Overrides Sub Dibujar(g As Graphics)
            If m_Bounds.Width <= 0 OrElse m_Bounds.Height <= 0 Then Return
            If FillGradientStyle = FillGradientStyle.Horizontal Then
                Using b As New LinearGradientBrush(m_Bounds, FillColor, FillGradientColor, LinearGradientMode.Horizontal)
                    g.FillRectangle(b, m_Bounds)
                End Using
            End If
            Using p As Pen = Lapiz()
                g.DrawRectangle(p, m_Bounds)
            End Using
        End Sub
    End Class

End Namespace
